<%@ Page Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Framework.LoginPage" %>
<%-- Stands in for DotNetNuke's sign-in page. --%>
