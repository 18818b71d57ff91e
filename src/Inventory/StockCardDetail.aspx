<%@ Page Language="C#" AutoEventWireup="false" Inherits="Inventory_StockCardDetail" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Stock Card</title>
</head>
<body>
<form id="form1" runat="server">
    <h2><asp:Label ID="lbTitle" runat="server" /></h2>
    <asp:Label ID="lbMaterial" runat="server" />
    <div id="responseText" runat="server"></div>
</form>
</body>
</html>
