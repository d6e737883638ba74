<%@ Page Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Framework.DefaultPage" %>
<%-- Stands in for DotNetNuke's host page: the stand-in's DefaultPage fills the form with the module's controls. --%>
<html>
<head runat="server"><title>DNNAuction</title></head>
<body>
<form id="Form" runat="server" enctype="multipart/form-data"></form>
</body>
</html>
