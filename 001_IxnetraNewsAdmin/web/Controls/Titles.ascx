<%@ Control Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.Controls.Titles" %>
<%@ Register TagPrefix="uc" TagName="PathBar" Src="PathBar.ascx" %>
<asp:Table id="tblMain" runat="server" Width="100%" CellPadding="0" CellSpacing="0">
<asp:TableRow><asp:TableCell><asp:Label id="lblTitle" CssClass="titulos" runat="server" /><uc:PathBar id="pathBar" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell id="cellLine" CssClass="linea_princ" runat="server" /></asp:TableRow>
<asp:TableRow><asp:TableCell><asp:Label id="lblSubtitle" CssClass="11pt-negro" runat="server" /></asp:TableCell></asp:TableRow>
</asp:Table>
