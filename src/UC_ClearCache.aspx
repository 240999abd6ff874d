<%@ Page Language="C#" AutoEventWireup="false" Inherits="IxbeDor.Modules.HitCounter.UC_ClearCache" %>
<html><body>The site's cache is cleared.</body></html>
