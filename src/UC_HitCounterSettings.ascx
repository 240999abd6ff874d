<%@ Control Language="C#" AutoEventWireup="false" Inherits="IxbeDor.Modules.HitCounter.UC_HitCounterSettings" %>
<%@ Register TagPrefix="dnn" TagName="TextEditor" Src="~/controls/TextEditor.ascx" %>
<asp:Label ID="lblMessage" runat="server" />
<table>
  <tr>
    <td><asp:Label ID="lblHitOption" runat="server" /></td>
    <td><asp:DropDownList ID="ddHitOption" runat="server" /><br /><asp:Literal ID="litOptionInfo" runat="server" /></td>
  </tr>
  <tr>
    <td><asp:Label ID="lblNumberLength" runat="server" /></td>
    <td>
      <asp:TextBox ID="txtNumberLength" runat="server" />
      <asp:RegularExpressionValidator ID="regexNumberLength" runat="server" ControlToValidate="txtNumberLength" ValidationExpression="\d+" Display="Dynamic" />
      <br /><asp:Literal ID="litNumberLengthInfo" runat="server" />
    </td>
  </tr>
  <tr>
    <td><asp:Label ID="lblTemplate" runat="server" /></td>
    <td><dnn:TextEditor ID="txtTemplate" runat="server" /><br /><asp:Literal ID="litTemplateInfo" runat="server" /></td>
  </tr>
  <tr>
    <td><asp:Label ID="lblInitialHits" runat="server" /></td>
    <td>
      <asp:TextBox ID="txtInitialHits" runat="server" Text="0" />
      <asp:RegularExpressionValidator ID="regexInitialHits" runat="server" ControlToValidate="txtInitialHits" ValidationExpression="\d+" Display="Dynamic" />
    </td>
  </tr>
  <tr>
    <td><asp:Label ID="lblCookiesExpiryDays" runat="server" /></td>
    <td><asp:TextBox ID="txtCookiesExpiryDays" runat="server" /></td>
  </tr>
</table>
<asp:Button ID="btnUpdate" runat="server" />
<asp:Button ID="btnBack" runat="server" CausesValidation="false" />
