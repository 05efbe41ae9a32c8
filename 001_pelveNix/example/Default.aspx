<%@ Page Language="C#" Inherits="pelveNix.Example.DefaultPage" %>
<html>
<head><title>Slide menu example</title></head>
<body>
<asp:Literal ID="MenuLiteral" runat="server" />
</body>
</html>
