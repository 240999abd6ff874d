<%@ Page Language="C#" AutoEventWireup="false" Inherits="IxbeDor.Modules.HitCounter.Tests.CacheProbe" %>
