<%@ Page Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Framework.DefaultPage" %>
<%-- Stand-in for DNN's host page: shows one module of the tab. --%>
<html>
<head><title>HitCounter</title></head>
<body><form id="Form1" runat="server"></form></body>
</html>
