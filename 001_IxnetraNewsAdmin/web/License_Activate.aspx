<%@ Page Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.License_Activate" %>
<%@ Register TagPrefix="uc" TagName="Titles" Src="Controls/Titles.ascx" %>
<html>
<head>
<title>NEWS</title>
<link rel="stylesheet" type="text/css" href="styles.css">
</head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Titles id="tltMain" runat="server" Subtitle="LBL_LICENSE_ACTIVATE_PAGE_SUBTITLE" />
<asp:Table id="Table1" runat="server" Width="100%">
<asp:TableRow><asp:TableCell><asp:Image id="Image1" runat="server" /></asp:TableCell>
<asp:TableCell><asp:Label id="lblInstructions" CssClass="texto" runat="server" Text="LBL_LICENSE_ACTIVATE_INSTRUCTIONS" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table id="Table2" runat="server">
<asp:TableRow><asp:TableCell><asp:Label id="Label1" CssClass="texto" runat="server" Text="LBL_SERIAL_NUMBER" /></asp:TableCell>
<asp:TableCell><asp:TextBox id="txtSerialNumber" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell><asp:Label id="lblActivationNumber" CssClass="texto" runat="server" Text="LBL_ACTIVATION_NUMBER" /></asp:TableCell>
<asp:TableCell><asp:TextBox id="txtActivationNumber" TextMode="MultiLine" Rows="4" Columns="60" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell /><asp:TableCell><asp:Button id="cmdActivate" CssClass="botones_navegacion" runat="server" Text="CMD_ACTIVATE" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell ColumnSpan="2"><asp:Label id="lblLicenseInfo" CssClass="texto" runat="server" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table id="Table3" runat="server" Width="100%">
<asp:TableRow><asp:TableCell CssClass="linea_princ" style="height:1px" /></asp:TableRow>
<asp:TableRow><asp:TableCell><asp:HyperLink id="HyperLink1" CssClass="link" runat="server" NavigateUrl="License_Generate.aspx" Text="LBL_LICENSE_GENERATE_PAGE_TITLE" /></asp:TableCell></asp:TableRow>
</asp:Table>
</form>
</body>
</html>
