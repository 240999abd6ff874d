Option Strict On
Option Explicit On

Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities
Imports DotNetNuke.Common
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.UI.Modules


''' <summary>
''' Renders the hit counter for one module instance. On each load it reads the module's record
''' through HitCounterController with False, uses HitOption to decide whether this request counts,
''' and if so replaces the record with the one returned by the True call. It then turns the hit
''' count into one span per digit, inserts them into the stored template and adds the result to
''' pnlCounter. Session and cookie markers include the module id, so several counters track visitors
''' independently. If no record exists, a localized prompt is shown, and the actions menu links to
''' the edit and license screens.
''' </summary>
Public Class UC_HitCounter
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase
    Implements DotNetNuke.Entities.Modules.IActionable


    Private _HitCounter As HitCounterController
    Private _HitCounterSetting As HitCounterInfo
    Private _hits As Integer
    Private _numberLength As Integer
    Private _hitcounterDisplay As System.Text.StringBuilder
    Private _template As String
    Private _sbNumberImages As System.Text.StringBuilder

#Region "Control Declarations"

    Protected pnlCounter As System.Web.UI.WebControls.Panel
    Dim resultLiteral As Web.UI.WebControls.Literal

#End Region

#Region "Event Handlers"

    ' -------------------------------------------------------------------------------------------
    ' Page_Load
    ' -------------------------------------------------------------------------------------------
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _HitCounter = New HitCounterController

        ' get module settings
        _HitCounterSetting = _HitCounter.GetHitCounter(ModuleId, False)
        resultLiteral = New Literal()
        If Not _HitCounterSetting Is Nothing Then
            ' Set hits according to the selected Hit Option
            Select Case _HitCounterSetting.HitOption
                ' Each Case calls GetHitCounter with True only when the code's comments say a hit
                ' counts. A HitOption outside 0 to 3 matches no Case, so the page shows the number
                ' read with False and the visit is not counted.
                Case 0
                    '1 hit = every visitor hit
                    _HitCounterSetting = _HitCounter.GetHitCounter(ModuleId, True)
                ' Postbacks on the same page are ignored, so a visitor adds at most one hit per
                ' fresh GET.
                Case 1
                    'Only one hit per post session
                    If Not Page.IsPostBack Then
                        _HitCounterSetting = _HitCounter.GetHitCounter(ModuleId, True)
                    End If
                Case 2
                    'Only one hit per browser session
                    If Session("IxbeDor_HitCounter_HitOption_" & ModuleId.ToString) Is Nothing Then
                        ' The session value only marks that this module was counted; its content
                        ' is never read, only tested for Nothing.
                        Session("IxbeDor_HitCounter_HitOption_" & ModuleId.ToString) = "1"
                        _HitCounterSetting = _HitCounter.GetHitCounter(ModuleId, True)
                    End If
                Case 3
                    'Only one hit per cookie
                    If Utils.GetCookie("IxbeDor_HitCounter_HitOption_" & ModuleId.ToString, "", _HitCounterSetting.CookiesExpiryDays) = String.Empty Then
                        Utils.SetCookie("IxbeDor_HitCounter_HitOption_" & ModuleId.ToString, "1", _HitCounterSetting.CookiesExpiryDays)
                        _HitCounterSetting = _HitCounter.GetHitCounter(ModuleId, True)
                    End If
            End Select

            ' Initialize template and create output
            _hitcounterDisplay = New System.Text.StringBuilder
            ' CInt rounds a fractional count and throws OverflowException if the value is outside
            ' the Integer range.
            _hits = CInt(_HitCounterSetting.Hits)
            _template = _HitCounterSetting.Template
            _numberLength = _HitCounterSetting.NumberLength


            ' A count longer than NumberLength is printed in full with no truncation; a shorter
            ' one is left-padded with zero spans. Example: hits 42 with length 6 gives four
            ' Number0 spans then 4 and 2, showing 000042; hits 1234567 with length 6 shows all
            ' seven digits.
            If _hits.ToString.Length > _numberLength Then
                For i As Integer = 0 To _hits.ToString.Length - 1
                    ' The class name ends in the digit itself, so CSS can style each numeral 0 to
                    ' 9 separately.
                    _hitcounterDisplay.Append("<span class=""IxbeDor_Number" & _hits.ToString.Substring(i, 1) & """>" & _hits.ToString.Substring(i, 1) & "</span>")
                Next
            Else
                ' When the lengths are equal this loop runs from 1 to 0, so no padding is added.
                For i As Integer = 1 To _numberLength - _hits.ToString.Length
                    _hitcounterDisplay.Append("<span class=""IxbeDor_Number0"">0</span>")
                Next
                For i As Integer = 0 To _hits.ToString.Length - 1
                    _hitcounterDisplay.Append("<span class=""IxbeDor_Number" & _hits.ToString.Substring(i, 1) & """>" & _hits.ToString.Substring(i, 1) & "</span>")
                Next
            End If
            _template = _template.Replace("[HITCOUNTER]", _hitcounterDisplay.ToString)


            ' HtmlDecode turns entity-encoded markup saved from the settings editor back into HTML
            ' before output.
            resultLiteral.Text = Server.HtmlDecode(_template)

        Else
            ' The hit counter could not be found for the given module id. Probaly no settings has been entered yet.
            resultLiteral.Text = Localization.GetString("Settings.Text", LocalResourceFile)
        End If
        resultLiteral.Text += "<div class=""IxbeDor_Clear""></div>"
        ' The literal is rebuilt and added on every request, postbacks included, because controls
        ' added in code are not recreated automatically.
        pnlCounter.Controls.Add(resultLiteral)
    End Sub

#End Region

#Region "Optional Interfaces"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Registers the module actions required for interfacing with the portal 
    ''' framework
    ''' </summary>
    ''' <value>
    '''     ModuleActions is a collection of ModuleAction objects that are used 
    '''     to create the admin menu for the module
    ''' </value>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property ModuleActions() As DotNetNuke.Entities.Modules.Actions.ModuleActionCollection Implements DotNetNuke.Entities.Modules.IActionable.ModuleActions
        Get
            ' Both entries need Edit permission and pass the module id as mid, so the edit and
            ' license controls know which counter to open.
            Dim Actions As New DotNetNuke.Entities.Modules.Actions.ModuleActionCollection
            Actions.Add(GetNextActionID, Localization.GetString("Edit.Text", LocalResourceFile), "", "", "", DotNetNuke.Common.Globals.NavigateURL(TabId, "edit", New String() {"mid=" & ModuleId.ToString}), False, DotNetNuke.Security.SecurityAccessLevel.Edit, True, False)
            Actions.Add(GetNextActionID, Localization.GetString("License.Text", LocalResourceFile), "", "", "", DotNetNuke.Common.Globals.NavigateURL(TabId, "license", New String() {"mid=" & ModuleId.ToString}), False, DotNetNuke.Security.SecurityAccessLevel.Edit, True, False)
            Return Actions
        End Get
    End Property

#End Region

End Class
