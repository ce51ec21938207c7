<%@ Page Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin._Default" %>
<%@ Register TagPrefix="mp" Namespace="Ixnetra.News.Admin.MasterPages" Assembly="NewsAdmin" %>
<%@ Register TagPrefix="uc" TagName="Titles" Src="Controls/Titles.ascx" %>
<mp:ContentContainer id="ContentContainer1" runat="server">
<mp:Content id="Content" runat="server">
<uc:Titles id="tltMain" runat="server" Title="LBL_ADMINISTRATION" Subtitle="LBL_ADMINISTRATION_SUBTITLE" />
<asp:Table id="Table1" runat="server" Width="100%">
<asp:TableRow><asp:TableCell><asp:Label id="Label1" CssClass="titulos" runat="server" Text="LBL_LICENSE_AND_CONNECTIONS" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell><asp:Label id="lblLicenseInfo" CssClass="texto" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell><asp:HyperLink id="HyperLink1" CssClass="link" runat="server" NavigateUrl="~/License_Generate.aspx" Text="LBL_LICENSE_GENERATE_PAGE_TITLE" /> |
<asp:HyperLink CssClass="link" runat="server" NavigateUrl="~/License_Activate.aspx" Text="LBL_LICENSE_ACTIVATE_PAGE_TITLE" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table id="Table2" runat="server" Width="100%">
<asp:TableRow><asp:TableCell><asp:Label CssClass="titulos" runat="server" Text="LBL_SERVERS_AND_CUBES" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell><asp:HyperLink CssClass="link" runat="server" NavigateUrl="~/Servers.aspx?Mode=S" Text="LBL_MANAGE_SERVERS" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell><asp:HyperLink CssClass="link" runat="server" NavigateUrl="~/Cubes_Edit.aspx" Text="LBL_MANAGE_CUBES" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table id="Table3" runat="server" Width="100%">
<asp:TableRow><asp:TableCell CssClass="linea_princ" style="height:1px" /></asp:TableRow>
</asp:Table>
</mp:Content>
</mp:ContentContainer>
