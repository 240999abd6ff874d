Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Framework
Imports DotNetNuke.UI
Imports System.Web.Caching
Imports System.Web.UI
Imports DotNetNuke.Security
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

''' <summary>
''' Web page that, on its first request, clears the caches through Utils.ClearCaches, so simply
''' opening its address triggers the clear.
''' </summary>
Public Class UC_ClearCache
    Inherits Framework.PageBase


#Region "Private Methods"

    ' -------------------------------------------------------------------------------------------
    ' Page_Load
    ' -------------------------------------------------------------------------------------------
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Postbacks skip the call, so only the initial GET of the page clears anything.
        If Not Page.IsPostBack Then
            Utils.ClearCaches()
        End If
    End Sub

#End Region

End Class
