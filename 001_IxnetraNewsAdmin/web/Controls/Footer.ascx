<%@ Control Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.Controls.Footer" %>
<table width="100%"><tr><td class="linea_princ" style="height:1px"></td></tr><tr><td align="center"><asp:Label id="Label1" CssClass="texto" runat="server" /></td></tr></table>
