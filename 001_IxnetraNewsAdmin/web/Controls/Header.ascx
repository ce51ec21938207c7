<%@ Control Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.Controls.Header" %>
<table width="100%"><tr><td class="titulos"><a class="titulos" href="Default.aspx">NEWS</a></td></tr></table>
