<%@ Page Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.Show_Error" %>
<%@ Register TagPrefix="mp" Namespace="Ixnetra.News.Admin.MasterPages" Assembly="NewsAdmin" %>
<%@ Register TagPrefix="news" Namespace="Ixnetra.News.Admin.Controls" Assembly="NewsAdmin" %>
<mp:ContentContainer id="ContentContainer1" runat="server">
<mp:Content id="Content" runat="server">
<news:Block id="blkMain" runat="server" Title="LBL_ERROR" />
</mp:Content>
</mp:ContentContainer>
