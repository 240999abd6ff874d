#Region "References"
Imports System.IO
Imports System.Web
Imports System.Xml
#End Region


Public Class XmlLicenseCreator
    Private strError As String
    Private xmldocwrite As XmlTextWriter
    Private xmldocread As XmlDocument
    Private xmlnoderead As XmlNodeList

    ''' <summary>
    ''' Writes the license details for one portal to
    ''' Portals/&lt;portalID&gt;/IxbeDor_License/ixbedor_hitcounter_license.xml, replacing any
    ''' earlier file.
    ''' </summary>
    Public Sub CreateXMLLicense(ByVal portalID As Integer, ByVal licenseTo As String, ByVal version As String, ByVal licenseKey As String)

        If Not Directory.Exists(HttpContext.Current.Server.MapPath(DotNetNuke.Common.Globals.ApplicationPath & "/Portals/" & portalID.ToString() & "/IxbeDor_License")) Then
            Try
                ' A failed folder creation is ignored here; the writer below then fails to open
                ' and that error is kept in strError.
                Directory.CreateDirectory(HttpContext.Current.Server.MapPath(DotNetNuke.Common.Globals.ApplicationPath & "/Portals/" & portalID.ToString() & "/IxbeDor_License"))
            Catch ex As Exception
            End Try
        End If


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''Start Create License and save settings to file xml .
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Try
            xmldocwrite = New XmlTextWriter(HttpContext.Current.Server.MapPath(DotNetNuke.Common.Globals.ApplicationPath & "/Portals/" & portalID.ToString() & "/IxbeDor_License") & "/ixbedor_hitcounter_license.xml", System.Text.Encoding.UTF8)

            xmldocwrite.WriteStartDocument()

            ' The file has a single root IxbeDor holding Module, LicenseTo, Version and LicenseKey
            ' in that order.
            xmldocwrite.WriteStartElement("IxbeDor")

            xmldocwrite.WriteStartElement("Module")
            xmldocwrite.WriteString("IxbeDor HitCounter")
            xmldocwrite.WriteEndElement()

            xmldocwrite.WriteStartElement("LicenseTo")
            ' WriteString escapes markup characters, so a name containing & or < still gives
            ' well-formed XML.
            xmldocwrite.WriteString(licenseTo)
            xmldocwrite.WriteEndElement()

            xmldocwrite.WriteStartElement("Version")
            xmldocwrite.WriteString(version)
            xmldocwrite.WriteEndElement()

            xmldocwrite.WriteStartElement("LicenseKey")
            xmldocwrite.WriteString(licenseKey)
            xmldocwrite.WriteEndElement()

            'End set value license

            xmldocwrite.WriteEndElement()
            'close node 

            'Close file xml and write 
            xmldocwrite.Flush()
            ' Until Close runs, the file on disk may be incomplete.
            xmldocwrite.Close()
        Catch ex As Exception
            strError = ex.Message
        End Try

    End Sub

End Class
