<%@ Page Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin._Default" %>
<%@ Register TagPrefix="uc" TagName="Titles" Src="Controls/Titles.ascx" %>
<html>
<head>
<title>NEWS</title>
<link rel="stylesheet" type="text/css" href="styles.css">
</head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Titles id="tltMain" runat="server" Title="LBL_ADMINISTRATION" Subtitle="LBL_ADMINISTRATION_SUBTITLE" />
<asp:Table id="Table1" runat="server" Width="100%">
<asp:TableRow><asp:TableCell><asp:Label id="Label1" CssClass="titulos" runat="server" Text="LBL_LICENSE_AND_CONNECTIONS" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell><asp:Label id="lblLicenseInfo" CssClass="texto" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell><asp:HyperLink id="HyperLink1" CssClass="link" runat="server" NavigateUrl="License_Generate.aspx" Text="LBL_LICENSE_GENERATE_PAGE_TITLE" /> |
<a class="link" href="License_Activate.aspx">Activate the licence</a></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table id="Table2" runat="server" Width="100%">
<asp:TableRow><asp:TableCell CssClass="titulos">Servers and cubes</asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell><a class="link" href="Servers.aspx?Mode=S">Manage servers</a></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell><a class="link" href="Cubes_Edit.aspx">Manage cubes</a></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table id="Table3" runat="server" Width="100%">
<asp:TableRow><asp:TableCell CssClass="linea_princ" style="height:1px" /></asp:TableRow>
</asp:Table>
</form>
</body>
</html>
