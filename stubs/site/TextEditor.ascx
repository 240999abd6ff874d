<%@ Control Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.UI.UserControls.TextEditor" %>
<%-- Stand-in for DNN's text editor: a multi-line text box. --%>
<asp:TextBox ID="txtText" runat="server" TextMode="MultiLine" Rows="5" Columns="60" />
