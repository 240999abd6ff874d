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
Imports DotNetNuke.UI
Imports DotNetNuke.Common.Utilities.Calendar
Imports DotNetNuke.UI.Services
Imports DotNetNuke.Common

''' <summary>
''' Edit screen for one module's hit counter. On first load it localizes the labels, fills the
''' HitOption dropdown and binds the stored record into the inputs, or fills defaults when there is
''' none. On Update it checks the validators, builds a new HitCounterInfo from the inputs, saves it
''' through HitCounterController and redirects to the tab's normal view; Back redirects without
''' saving. The dropdown values 0 to 3 are the codes that UC_HitCounter switches on.
''' </summary>
Public Class UC_HitCounterSettings
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase


    Private _HitCounter As HitCounterController
    Private _HitCounterSetting As HitCounterInfo

#Region "Controls"
    Protected lblMessage As System.Web.UI.WebControls.Label
    Protected ddHitOption As System.Web.UI.WebControls.DropDownList
    Protected litOptionInfo As System.Web.UI.WebControls.Literal
    Protected litNumberLengthInfo As System.Web.UI.WebControls.Literal
    Protected lblHitOption As System.Web.UI.WebControls.Label
    Protected lblNumberLength As System.Web.UI.WebControls.Label

    Protected lblTemplate As System.Web.UI.WebControls.Label
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents btnBack As System.Web.UI.WebControls.Button
    Protected lblInitialHits As System.Web.UI.WebControls.Label
    Protected regexNumberLength As System.Web.UI.WebControls.RegularExpressionValidator
    Protected regexInitialHits As System.Web.UI.WebControls.RegularExpressionValidator
    Protected litTemplateInfo As System.Web.UI.WebControls.Literal
    Protected lblCookiesExpiryDays As System.Web.UI.WebControls.Label

    Protected txtNumberLength As System.Web.UI.WebControls.TextBox
    Protected txtTemplate As DotNetNuke.UI.UserControls.TextEditor
    Protected txtInitialHits As System.Web.UI.WebControls.TextBox
    Protected txtCookiesExpiryDays As System.Web.UI.WebControls.TextBox

#End Region


#Region "Event Handlers"

    ' -------------------------------------------------------------------------------------------
    ' Page_Load
    ' -------------------------------------------------------------------------------------------
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblMessage.Text = ""
        ' Binding only on the first GET lets ViewState keep the user's edits across postbacks;
        ' rebinding would overwrite them before btnUpdate_Click reads them.
        If Not Page.IsPostBack Then
            ' Must run before GetSettings, which selects a dropdown item by value and needs the
            ' four items already present.
            LoadResourceStrings()
            GetSettings()
        End If

    End Sub

#End Region

#Region "Private Methods"

    Protected Sub LoadResourceStrings()
        ' Cleared first so the items never duplicate; the values 0 to 3 must stay in step with the
        ' Select Case in UC_HitCounter.
        ddHitOption.Items.Clear()
        ddHitOption.Items.Add(New ListItem(Localization.GetString("Option1.Text", LocalResourceFile), "0"))
        ddHitOption.Items.Add(New ListItem(Localization.GetString("Option2.Text", LocalResourceFile), "1"))
        ddHitOption.Items.Add(New ListItem(Localization.GetString("Option3.Text", LocalResourceFile), "2"))
        ddHitOption.Items.Add(New ListItem(Localization.GetString("Option4.Text", LocalResourceFile), "3"))
        litOptionInfo.Text = Localization.GetString("OptionInfo.Text", LocalResourceFile)

        litNumberLengthInfo.Text = Localization.GetString("NumberLengthInfo.Text", LocalResourceFile)
        lblHitOption.Text = Localization.GetString("lblHitOption.Text", LocalResourceFile)
        lblNumberLength.Text = Localization.GetString("lblNumberLength.Text", LocalResourceFile)
        lblTemplate.Text = Localization.GetString("lblTemplate.Text", LocalResourceFile)
        btnUpdate.Text = Localization.GetString("btnUpdate.Text", LocalResourceFile)
        btnBack.Text = Localization.GetString("btnBack.Text", LocalResourceFile)

        lblInitialHits.Text = Localization.GetString("lblInitialHits.Text", LocalResourceFile)
        regexNumberLength.Text = Localization.GetString("regexNumberLength.Text", LocalResourceFile)
        regexInitialHits.Text = Localization.GetString("regexInitialHits.Text", LocalResourceFile)
        litTemplateInfo.Text = Localization.GetString("TemplateInfo.Text", LocalResourceFile)
        lblCookiesExpiryDays.Text = Localization.GetString("lblCookiesExpiryDays.Text", LocalResourceFile)

    End Sub

    Protected Sub GetSettings()

        _HitCounter = New HitCounterController

        ' get module settings
        _HitCounterSetting = _HitCounter.GetHitCounter(ModuleId, False)
        If Not _HitCounterSetting Is Nothing Then

            ' The hit counter could be found for the given module id. Bind data to edit fields.
            txtNumberLength.Text = _HitCounterSetting.NumberLength.ToString
            txtTemplate.Text = _HitCounterSetting.Template
            ddHitOption.Items.FindByValue(_HitCounterSetting.HitOption.ToString).Selected = True
            ' The current count is shown here, so saving without touching it keeps the counter,
            ' because Update writes this box back as Hits.
            txtInitialHits.Text = _HitCounterSetting.Hits.ToString
            txtCookiesExpiryDays.Text = _HitCounterSetting.CookiesExpiryDays.ToString
        Else

            ' The hit counter could not be found for the given module id. Probaly no settings has been entered yet.
            txtNumberLength.Text = "6"
            txtTemplate.Text = "[HITCOUNTER] views"
            txtCookiesExpiryDays.Text = "30"
        End If
    End Sub

    Protected Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ' Stops when the number-length or initial-hits validators reject their text.
        If Not Page.IsValid Then Exit Sub
        ' A fresh object is filled because fields do not survive between requests and GetSettings
        ' does not run on postback; every value comes from the inputs.
        _HitCounterSetting = New HitCounterInfo
        _HitCounter = New HitCounterController

        ' Update module settings
        _HitCounterSetting.ModuleID = ModuleId

        ' Val reads the leading numeric part and gives 0 for unreadable text, so "12abc" becomes
        ' 12 and "" becomes 0; CInt then rounds to Integer.
        _HitCounterSetting.NumberLength = CInt(Val(txtNumberLength.Text))
        _HitCounterSetting.Template = txtTemplate.Text
        _HitCounterSetting.Hits = Val(txtInitialHits.Text)
        _HitCounterSetting.CookiesExpiryDays = CInt(Val(txtCookiesExpiryDays.Text))
        ' Zero or negative days, including a blank box, fall back to 30.
        If _HitCounterSetting.CookiesExpiryDays <= 0 Then _HitCounterSetting.CookiesExpiryDays = 30
        _HitCounterSetting.HitOption = CInt(Val(ddHitOption.SelectedValue))

        ' The whole record is passed, so Hits is overwritten with the box value; this is how the
        ' count is set or reset.
        _HitCounter.UpdateHitCounter(_HitCounterSetting)
        lblMessage.Text = Localization.GetString("UpdateMessage.Text", LocalResourceFile)
        ' No control key in the URL returns to the module's normal view.
        Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId, "", ""))
    End Sub

    Protected Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click

        ' Leaves without saving, discarding any input.
        Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId, "", ""))

    End Sub

#End Region

End Class
