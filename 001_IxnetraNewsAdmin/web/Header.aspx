<%@ Page Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.Header" %>
<html>
<head>
<link rel="stylesheet" type="text/css" href="styles.css">
</head>
<body>
<table width="100%"><tr><td class="titulos"><a class="titulos" href="Default.aspx" target="_top">NEWS</a></td></tr></table>
</body>
</html>
