<%@ Page Language="C#" %>
<%@ Register TagPrefix="rad" Namespace="Telerik.RadPanelbar" Assembly="RadPanelbar" %>
<html>
<head><title>Panel bar example</title></head>
<body>
<form id="MainForm" runat="server">
  <rad:RadPanelbar ID="Panelbar1" runat="server" ContentFile="~/Panelbar.xml" Width="220px"
    MenuBorderColor="#646697" ItemColorOver="#d13434" HeaderFont-Bold="true" />
</form>
</body>
</html>
