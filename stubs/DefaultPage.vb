' Stand-in for DNN's host page, Default.aspx?tabid=N[&ctl=KEY][&mid=M]: shows one module, whose
' ModuleId is mid when given and else N, through the control registered under KEY (none: the view)
' in a module manifest of the site's DesktopModules folder.
Namespace Framework
    Public Class DefaultPage
        Inherits PageBase

        Protected Form1 As HtmlControls.HtmlForm

        Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
            Dim tabId As Integer = CInt(Request.QueryString("tabid"))
            Dim moduleControl As Entities.Modules.PortalModuleBase = CType(LoadControl(ControlSource(If(Request.QueryString("ctl"), ""))), Entities.Modules.PortalModuleBase)
            moduleControl.TabId = tabId
            moduleControl.ModuleId = If(Request.QueryString("mid") Is Nothing, tabId, CInt(Request.QueryString("mid")))
            moduleControl.PortalId = 0

            ' The action menu, as DNN shows it.
            If TypeOf moduleControl Is Entities.Modules.IActionable Then
                For Each action As Entities.Modules.Actions.ModuleAction In CType(moduleControl, Entities.Modules.IActionable).ModuleActions
                    Form1.Controls.Add(New WebControls.HyperLink With {.Text = action.Title, .NavigateUrl = action.Url})
                    Form1.Controls.Add(New LiteralControl(" "))
                Next
            End If
            Form1.Controls.Add(moduleControl)
        End Sub

        Private Function ControlSource(ByVal key As String) As String
            For Each manifest As String In Directory.GetFiles(Server.MapPath("~/DesktopModules"), "*.dnn", SearchOption.AllDirectories)
                Dim doc As New XmlDocument
                doc.Load(manifest)
                For Each folder As XmlElement In doc.SelectNodes("//folder")
                    For Each control As XmlElement In folder.SelectNodes("modules/module/controls/control")
                        If If(control("key")?.InnerText, "") = key Then
                            Return "~/DesktopModules/" & folder("foldername").InnerText & "/" & control("src").InnerText
                        End If
                    Next
                Next
            Next
            ' No control under that key: the page answers 404.
            Response.StatusCode = 404
            Response.End()
            Return Nothing
        End Function
    End Class
End Namespace
