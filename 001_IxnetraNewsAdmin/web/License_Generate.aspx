<%@ Page Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.License_Generate" %>
<%@ Register TagPrefix="uc" TagName="Titles" Src="Controls/Titles.ascx" %>
<html>
<head>
<title>NEWS</title>
<link rel="stylesheet" type="text/css" href="styles.css">
</head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Titles id="tltMain" runat="server" Subtitle="LBL_LICENSE_GENERATE_PAGE_SUBTITLE" />
<asp:Table id="Table1" runat="server" Width="100%">
<asp:TableRow><asp:TableCell><asp:Image id="Image1" runat="server" /></asp:TableCell>
<asp:TableCell><asp:Label id="lblInstructions" CssClass="texto" runat="server" Text="LBL_LICENSE_GENERATE_INSTRUCTIONS" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table id="Table2" runat="server">
<asp:TableRow><asp:TableCell><asp:Label id="lblSerialNumber" CssClass="texto" runat="server" Text="LBL_SERIAL_NUMBER" /></asp:TableCell>
<asp:TableCell><asp:TextBox id="txtSerialNumber" runat="server" /></asp:TableCell>
<asp:TableCell><asp:Button id="cmdGenerate" CssClass="botones_navegacion" runat="server" Text="CMD_GENERATE" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell><asp:Label id="lblActivationNumber" CssClass="texto" runat="server" Text="LBL_ACTIVATION_NUMBER" /></asp:TableCell>
<asp:TableCell ColumnSpan="2"><asp:TextBox id="txtActivationNumber" TextMode="MultiLine" Rows="4" Columns="60" ReadOnly="true" runat="server" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table id="Table3" runat="server" Width="100%">
<asp:TableRow id="rowlink" Visible="false" runat="server"><asp:TableCell><asp:Label id="Label2" CssClass="texto" runat="server" Text="LBL_ACTIVATE_NOW" />
<asp:HyperLink id="hActivate" CssClass="link" runat="server" NavigateUrl="URL_LICENSE_ACTIVATE" Text="LBL_LICENSE_ACTIVATE_PAGE_TITLE" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell CssClass="linea_princ" style="height:1px" /></asp:TableRow>
<asp:TableRow><asp:TableCell><asp:HyperLink id="HyperLink1" CssClass="link" runat="server" NavigateUrl="License_Activate.aspx" Text="LBL_LICENSE_ACTIVATE_PAGE_TITLE" />
<asp:HyperLink id="HyperLink2" CssClass="link" runat="server" NavigateUrl="Default.aspx" Text="LBL_HOME" /></asp:TableCell></asp:TableRow>
</asp:Table>
</form>
</body>
</html>
