''' <summary>
''' Keeps each module's counter in one XML file of the site,
''' App_Data/HitCounter/&lt;moduleId&gt;.xml, so counts survive a restart.
''' </summary>
Public Class HitCounterController
    ' One lock around read, add and write, so two requests at once don't lose a hit.
    Private Shared ReadOnly CounterLock As New Object

    ''' <summary>
    ''' The saved counter of the module, or Nothing when none was ever saved. With increment True,
    ''' one hit is added and saved first.
    ''' </summary>
    Public Function GetHitCounter(ByVal moduleId As Integer, ByVal increment As Boolean) As HitCounterInfo
        SyncLock CounterLock
            Dim fileName As String = CounterFile(moduleId)
            If Not File.Exists(fileName) Then Return Nothing

            Dim xmldocread As New XmlDocument
            xmldocread.Load(fileName)
            Dim counter As XmlElement = xmldocread.DocumentElement
            Dim info As New HitCounterInfo
            info.ModuleID = moduleId
            info.HitOption = XmlConvert.ToInt32(counter("HitOption").InnerText)
            info.NumberLength = XmlConvert.ToInt32(counter("NumberLength").InnerText)
            info.CookiesExpiryDays = XmlConvert.ToInt32(counter("CookiesExpiryDays").InnerText)
            info.Template = counter("Template").InnerText
            info.Hits = XmlConvert.ToDouble(counter("Hits").InnerText)

            If increment Then
                info.Hits += 1
                UpdateHitCounter(info)
            End If
            Return info
        End SyncLock
    End Function

    ''' <summary>
    ''' Saves all of info, the count included, for info.ModuleID, replacing what was saved before.
    ''' </summary>
    Public Sub UpdateHitCounter(ByVal info As HitCounterInfo)
        SyncLock CounterLock
            Dim fileName As String = CounterFile(info.ModuleID)
            Directory.CreateDirectory(Path.GetDirectoryName(fileName))

            Using xmldocwrite As New XmlTextWriter(fileName, Encoding.UTF8)
                xmldocwrite.WriteStartDocument()
                xmldocwrite.WriteStartElement("HitCounter")
                xmldocwrite.WriteElementString("HitOption", XmlConvert.ToString(info.HitOption))
                xmldocwrite.WriteElementString("NumberLength", XmlConvert.ToString(info.NumberLength))
                xmldocwrite.WriteElementString("CookiesExpiryDays", XmlConvert.ToString(info.CookiesExpiryDays))
                xmldocwrite.WriteElementString("Template", info.Template)
                xmldocwrite.WriteElementString("Hits", XmlConvert.ToString(info.Hits))
                xmldocwrite.WriteEndElement()
            End Using
        End SyncLock
    End Sub

    Private Function CounterFile(ByVal moduleId As Integer) As String
        Return HttpContext.Current.Server.MapPath(DotNetNuke.Common.Globals.ApplicationPath & "/App_Data/HitCounter/" & moduleId.ToString() & ".xml")
    End Function

End Class
