<%@ Page Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.Servers_Edit" %>
<%@ Register TagPrefix="mp" Namespace="Ixnetra.News.Admin.MasterPages" Assembly="NewsAdmin" %>
<%@ Register TagPrefix="news" Namespace="Ixnetra.News.Admin.Controls" Assembly="NewsAdmin" %>
<%@ Register TagPrefix="uc" TagName="PathBar" Src="Controls/PathBar.ascx" %>
<mp:ContentContainer id="ContentContainer1" runat="server">
<mp:Content id="Content" runat="server">
<uc:PathBar id="PathBar1" runat="server" />
<asp:Label id="lblSubtitle" CssClass="11pt-negro" runat="server" Text="LBL_SERVERS_EDIT_PAGE_SUBTITLE" />
<news:Block id="blkMain" runat="server" />
<table>
<tr><td colspan="2"><asp:Label id="Label9" CssClass="titulos" runat="server" Text="LBL_SERVER" /></td></tr>
<tr><td><asp:Label id="Label1" CssClass="texto" runat="server" Text="LBL_SERVER_ALIAS" /></td><td><asp:TextBox id="txtName" runat="server" /></td></tr>
<tr><td><asp:Label id="Label2" CssClass="texto" runat="server" Text="LBL_DESCRIPTION" /></td><td><asp:TextBox id="txtDescription" runat="server" /></td></tr>
<tr><td><asp:Label id="Label3" CssClass="texto" runat="server" Text="LBL_SERVER_NAME" /></td><td><asp:TextBox id="txtServer" runat="server" /></td></tr>
<tr><td><asp:Label id="Label4" CssClass="texto" runat="server" Text="LBL_PROVIDER" /></td><td><asp:DropDownList id="listBoxProviders" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Label id="Label10" CssClass="titulos" runat="server" Text="LBL_SERVER_ACCOUNT" /></td></tr>
<tr><td><asp:Label id="Label5" CssClass="texto" runat="server" Text="LBL_USER" /></td><td><asp:TextBox id="txtUser" runat="server" /></td></tr>
<tr><td><asp:Label id="Label6" CssClass="texto" runat="server" Text="LBL_PASSWORD" /></td><td><asp:TextBox id="txtPassword" TextMode="Password" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Label id="Label11" CssClass="titulos" runat="server" Text="LBL_OPTIONS" /></td></tr>
<tr><td><asp:Label id="Label7" CssClass="texto" runat="server" Text="LBL_MEMBER_SECURITY" /></td><td><asp:RadioButton id="rEnabled" GroupName="security" CssClass="texto" runat="server" Text="LBL_ENABLED" /> <asp:RadioButton id="rDisabled" GroupName="security" CssClass="texto" runat="server" Text="LBL_DISABLED" /></td></tr>
<tr><td><asp:Label id="Label8" CssClass="texto" runat="server" Text="LBL_NEW_CUBES" /></td><td><asp:RadioButton id="rShowNewCubes" GroupName="newcubes" CssClass="texto" runat="server" Text="LBL_SHOW_NEW_CUBES" /> <asp:RadioButton id="rHideNewCubes" GroupName="newcubes" CssClass="texto" runat="server" Text="LBL_HIDE_NEW_CUBES" /></td></tr>
<tr><td colspan="2"><asp:Label id="messages" runat="server" /></td></tr>
<tr><td colspan="2" class="linea_princ" style="height:1px"></td></tr>
<tr><td colspan="2" align="right"><asp:Button id="btnTestConnection" CssClass="botones_navegacion" runat="server" Text="CMD_TEST_CONNECTION" />
<asp:Button id="btnAdd" CssClass="botones_navegacion" runat="server" Text="CMD_OK" />
<asp:Button id="btnCancel" CssClass="botones_navegacion" runat="server" Text="CMD_CANCEL" /></td></tr>
</table>
</mp:Content>
</mp:ContentContainer>
