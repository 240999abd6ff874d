Public Class DomainController
    ''' <summary>
    ''' Reduces a host name to the part visits are grouped by. Hosts of one or two pieces come back
    ''' as they are, and an empty name gives an empty result. A Nothing host name throws on the
    ''' lowercasing.
    ''' </summary>
    Public Shared Function GetDomainFromUrl(ByVal hostName As String) As String
        Dim domain As String = ""
        hostName = hostName.ToLower
        If hostName.IndexOf("www.") = 0 Then
            hostName = hostName.Replace("www.", "")
        End If

        ' With four or more pieces, "a.b.mysite.com" keeps "mysite.com" because "mysite" is longer
        ' than three letters. "shop.example.co.uk" keeps "example.co.uk" because "co" is not.
        Dim mHostnameSplitArray() As String = hostName.Split("."c)
        If mHostnameSplitArray.Length > 3 Then
            'More than three pieces
            If mHostnameSplitArray(mHostnameSplitArray.Length - 2).Length > 3 Then
                'If the second last piece of the host name is > 3 which means it has vanity .. so one level of subdomain
                domain = mHostnameSplitArray(mHostnameSplitArray.Length - 2) & "." & mHostnameSplitArray(mHostnameSplitArray.Length - 1)
            Else
                'Else two levels of host name so we need three pieces including the subdomain
                domain = mHostnameSplitArray(mHostnameSplitArray.Length - 3) & "." & mHostnameSplitArray(mHostnameSplitArray.Length - 2) & "." & mHostnameSplitArray(mHostnameSplitArray.Length - 1)
            End If
        ElseIf mHostnameSplitArray.Length > 2 Then
            'Exactly three pieces
            If mHostnameSplitArray(2).Length = 2 Then
                'The last piece is a two letter country code
                Select Case mHostnameSplitArray(2)
                    Case "as", "aq", "aw", "az", "ax", "dz", "ad", "ai", "aq", "am", "ac", "at", "bs", "by", "bz", "bm", "bo", "bw", "je", "bf", "bb", _
                         "be", "bj", "bt", "ba", "bv", "qq", "io", "bq", "bi", "cm", "cv", "cf", "cl", "cx", "cd", "ci", "cu", "cz", "ca", "ky", "td", _
                         "cn", "cc", "km", "cq", "hr", "dk", "dm", "dj", "tp", "gg", "ee", "eu", "ec", "er", "fr", "pf", "fi", "gf", "tf", "ga", "ge", "gb", _
                         "gl", "gp", "gw", "gm", "de", "gr", "gd", "gy", "ht", "va", "hk", "hm", "hn", "is", "iq", "it", "in", "ir", "ie", "jp", "kz", "kp", _
                         "kg", "la", "li", "lu", "lv", "lt", "mo", "mg", "ml", "mp", "mq", "mu", "md", "mn", "ma", "mm", "mw", "mv", "mt", "mh", "mr", "vt", _
                         "fm", "mc", "ms", "an", "ne", "nu", "no", "nl", "nc", "ps", "pq", "pn", "pt", "pw", "ph", "pl", "pr", "re", "ru", "ro", "rw", "kn", _
                         "pm", "sm", "cs", "sl", "sk", "su", "lk", "sd", "sj", "se", "lc", "vc", "st", "sn", "si", "so", "gs", "es", "sh", "sr", "sz", _
                         "ch", "tl", "tk", "tt", "tc", "tj", "tq", "to", "tn", "tm", "tv", "uq", "uz", "vu", "vn", "vq", "wf", "ws", "eh"
                        ' Each entry is wrapped in commas and the search adds commas on both
                        ' sides, so only whole pairs match; "co.at" does not match inside
                        ' "aco.at".
                        Dim tmpLookupString As String = ",com.dz,com.ai,com.aq,co.at,com.bs,com.bm,com.bo,com.bb,com.bt,com.qq,co.bi,co.ci,com.ky,com.cn,com.km,com.hr,com.ec,com.fr,com.ge,com.gp,com.hk,com.hn,co.in,co.ir,co.jp,com.lv,com.mo,com.mq,com.mu,co.ma,co.mw,com.mt,com.nc,com.ps,co.pn,com.pt,com.ph,com.pl,com.pr,com.re,com.ro,com.lk,com.sd,com.vc,com.es,com.tl,co.tt,com.tt,com.tj,com.uq,com.vn,"
                        If tmpLookupString.IndexOf("," & mHostnameSplitArray(1) & "." & mHostnameSplitArray(2) & ",") >= 0 Then
                            'Known second level under the country code, so we need three levels
                            domain = mHostnameSplitArray(0) & "." & mHostnameSplitArray(1) & "." & mHostnameSplitArray(2)
                        Else
                            tmpLookupString = ",au.com,cn.com,eu.com,hu.com,ru.com,se.com,se.net,uk.net,uy.com,br.com,de.com,gb.com,gb.net,no.com,sa.com,uk.com,us.com,za.com,"
                            If tmpLookupString.IndexOf("," & mHostnameSplitArray(1) & "." & mHostnameSplitArray(2) & ",") >= 0 Then
                                'Yes its here, so we need three levels
                                domain = mHostnameSplitArray(0) & "." & mHostnameSplitArray(1) & "." & mHostnameSplitArray(2)
                            Else
                                'No, so only two levels needed
                                domain = mHostnameSplitArray(1) & "." & mHostnameSplitArray(2)
                            End If
                        End If
                    ' A three-piece host ending in an unlisted two-letter code keeps all three
                    ' pieces, e.g. "shop.example.uk".
                    Case Else
                        'Not in the country code list, so we need three levels
                        domain = mHostnameSplitArray(0) & "." & mHostnameSplitArray(1) & "." & mHostnameSplitArray(2)
                End Select
            Else
                ' Endings that are not two letters drop the first piece: "blog.example.com" gives
                ' "example.com".
                domain = mHostnameSplitArray(1) & "." & mHostnameSplitArray(2)
            End If
        Else
            'No fancy processing needed for two levels
            domain = hostName
        End If

        Return domain
    End Function

End Class

Public Module LicenseManager
    Public Function GetTrialMessage() As String
        ' The message holds an anchor tag, so it only shows as a link where it is rendered as
        ' HTML.
        Return "Your trial has expired. If you would like to continue to use this module, please purchase the license key from <a href=""http://www.modulevendor.example/buynow.aspx"" target=""_blank"">our website</a>."
    End Function

    Public Function GetUpgradeErrorMessage() As String
        Return "Invalid upgrade version. Please contact us for more information."
    End Function

End Module
