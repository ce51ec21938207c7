<%@ Page Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.Cubes_Edit" %>
<%@ Register TagPrefix="mp" Namespace="Ixnetra.News.Admin.MasterPages" Assembly="NewsAdmin" %>
<%@ Register TagPrefix="news" Namespace="Ixnetra.News.Admin.Controls" Assembly="NewsAdmin" %>
<mp:ContentContainer id="ContentContainer1" runat="server">
<mp:Content id="Content" runat="server">
<news:Block id="blkMain" runat="server" />
</mp:Content>
</mp:ContentContainer>
