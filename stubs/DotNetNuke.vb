' Stand-in for DNN (DotNetNuke), the host program that loads the module: only the members that the
' module's files call, doing the plain work that DNN does for them.

Namespace Entities.Modules

    ''' <summary>A module's control; the host page sets ModuleId, TabId and PortalId.</summary>
    Public Class PortalModuleBase
        Inherits UserControl

        Private _lastActionId As Integer

        Public Property ModuleId As Integer
        Public Property TabId As Integer
        Public Property PortalId As Integer

        Public ReadOnly Property LocalResourceFile As String
            Get
                Return TemplateSourceDirectory & "/App_LocalResources/" & VirtualPathUtility.GetFileName(AppRelativeVirtualPath)
            End Get
        End Property

        Public Function GetNextActionID() As Integer
            _lastActionId += 1
            Return _lastActionId
        End Function
    End Class

    Public Interface IActionable
        ReadOnly Property ModuleActions As Actions.ModuleActionCollection
    End Interface

End Namespace

Namespace Entities.Modules.Actions

    Public Class ModuleAction
        Public ID As Integer
        Public Title, CmdName, CmdArg, Icon, Url As String
        Public UseActionEvent As Boolean
        Public Secure As Security.SecurityAccessLevel
        Public Visible, NewWindow As Boolean
    End Class

    Public Class ModuleActionCollection
        Inherits System.Collections.ObjectModel.Collection(Of ModuleAction)

        Public Overloads Function Add(ByVal ID As Integer, ByVal Title As String, ByVal CmdName As String, ByVal CmdArg As String, ByVal Icon As String, ByVal Url As String, ByVal UseActionEvent As Boolean, ByVal Secure As Security.SecurityAccessLevel, ByVal Visible As Boolean, ByVal NewWindow As Boolean) As ModuleAction
            Dim action As New ModuleAction With {.ID = ID, .Title = Title, .CmdName = CmdName, .CmdArg = CmdArg, .Icon = Icon, .Url = Url,
                .UseActionEvent = UseActionEvent, .Secure = Secure, .Visible = Visible, .NewWindow = NewWindow}
            Add(action)
            Return action
        End Function
    End Class

End Namespace

Namespace Security
    Public Enum SecurityAccessLevel
        Edit
    End Enum
End Namespace

Namespace Services.Localization
    Public Class Localization
        ''' <summary>The value of key in the resource file resourceFile &amp; ".resx" (a virtual path); Nothing when it has no such key.</summary>
        Public Shared Function GetString(ByVal key As String, ByVal resourceFile As String) As String
            Dim resx As New XmlDocument
            resx.Load(HttpContext.Current.Server.MapPath(resourceFile & ".resx"))
            For Each value As XmlNode In resx.SelectNodes("/root/data[@name]/value")
                If value.ParentNode.Attributes("name").Value = key Then Return value.InnerText
            Next
            Return Nothing
        End Function
    End Class
End Namespace

Namespace Common
    Public Class Globals
        ''' <summary>The site's virtual root, "" for the root itself.</summary>
        Public Shared ReadOnly Property ApplicationPath As String
            Get
                Return HttpContext.Current.Request.ApplicationPath.TrimEnd("/"c)
            End Get
        End Property

        ''' <summary>The host page of the tab, showing the control under controlKey ("" for the view).</summary>
        Public Shared Function NavigateURL(ByVal tabID As Integer, ByVal controlKey As String, ByVal ParamArray additionalParameters() As String) As String
            Dim url As String = ApplicationPath & "/Default.aspx?tabid=" & tabID
            If controlKey <> "" Then url &= "&ctl=" & controlKey
            For Each parameter As String In additionalParameters
                If parameter <> "" Then url &= "&" & parameter
            Next
            Return url
        End Function
    End Class
End Namespace

Namespace Framework
    Public Class PageBase
        Inherits Page
    End Class
End Namespace

Namespace UI.UserControls
    ''' <summary>DNN's text editor; its markup, controls/TextEditor.ascx, holds the text box txtText.</summary>
    Public Class TextEditor
        Inherits UserControl

        Protected txtText As System.Web.UI.WebControls.TextBox

        Public Property Text As String
            Get
                Return txtText.Text
            End Get
            Set(ByVal value As String)
                txtText.Text = value
            End Set
        End Property
    End Class
End Namespace
