<%@ Page Language="c#" AutoEventWireup="false" Inherits="Ixnetra.News.Admin.Test" %>
<html>
<body>
<form id="Form1" method="post" runat="server">
<asp:Button id="Button1" runat="server" Text="Button" />
</form>
</body>
</html>
