<%@ Control Language="C#" AutoEventWireup="false" Inherits="IxbeDor.Modules.HitCounter.UC_License" %>
<table>
  <tr>
    <td>License to:</td>
    <td><asp:TextBox ID="txtLicenseTo" runat="server" /></td>
  </tr>
  <tr>
    <td>License key:</td>
    <td><asp:TextBox ID="txtLicenseKey" runat="server" /></td>
  </tr>
</table>
<asp:Button ID="btnUpdate" runat="server" Text="Update" />
<asp:Button ID="btnBack" runat="server" Text="Back" />
