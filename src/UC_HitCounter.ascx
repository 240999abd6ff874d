<%@ Control Language="C#" AutoEventWireup="false" Inherits="IxbeDor.Modules.HitCounter.UC_HitCounter" %>
<asp:Panel ID="pnlCounter" runat="server" CssClass="IxbeDor_HitCounter" />
