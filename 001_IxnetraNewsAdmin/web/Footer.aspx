<%@ Page Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.Footer" %>
<html>
<head>
<link rel="stylesheet" type="text/css" href="styles.css">
</head>
<body>
<table width="100%"><tr><td class="linea_princ" style="height:1px"></td></tr></table>
</body>
</html>
