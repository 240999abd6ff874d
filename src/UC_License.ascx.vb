''' <summary>
''' The license screen that the view's License action opens: records who the module is licensed to
''' and the key that was entered, in the portal's license file.
''' </summary>
Public Class UC_License
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

    Protected txtLicenseTo As System.Web.UI.WebControls.TextBox
    Protected txtLicenseKey As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents btnBack As System.Web.UI.WebControls.Button

    Protected Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim licenseCreator As New XmlLicenseCreator
        licenseCreator.CreateXMLLicense(PortalId, txtLicenseTo.Text, Utils.ModuleVersion(), txtLicenseKey.Text)
        Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId, "", ""))
    End Sub

    Protected Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId, "", ""))
    End Sub

End Class
