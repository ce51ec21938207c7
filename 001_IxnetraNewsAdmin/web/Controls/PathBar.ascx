<%@ Control Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.Controls.PathBar" %>
<asp:Table id="Table1" runat="server" CellPadding="0" CellSpacing="0"><asp:TableRow><asp:TableCell id="cell" runat="server" /></asp:TableRow></asp:Table>
