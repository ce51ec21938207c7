<%@ Control Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.Controls.SiteTemplate" %>
<%@ Register TagPrefix="mp" Namespace="Ixnetra.News.Admin.MasterPages" Assembly="NewsAdmin" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="Footer.ascx" %>
<html>
<head>
<title>NEWS</title>
<link rel="stylesheet" type="text/css" href="styles.css">
</head>
<body>
<form id="Form1" method="post" runat="server">
<mp:Region id="Header" runat="server"><uc:Header runat="server" /></mp:Region>
<mp:Region id="Content" runat="server"></mp:Region>
<mp:Region id="Footer" runat="server"><uc:Footer runat="server" /></mp:Region>
</form>
</body>
</html>
