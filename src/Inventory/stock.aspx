<%@ Page Language="C#" AutoEventWireup="false" Inherits="Inventory_Stock" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Stock Card</title>
</head>
<body>
<form id="form1" runat="server">
    <h2><asp:Label ID="lb1" runat="server" /></h2>
    <asp:Label ID="lb2" runat="server" />
    <div id="chkInv" runat="server"></div>
    <asp:Panel ID="Panel1" runat="server">
        <asp:Label ID="lb3" runat="server" />
        <asp:DropDownList ID="ddlSelectGroup" runat="server" AutoPostBack="true">
            <asp:ListItem Value="0">Material group</asp:ListItem>
            <asp:ListItem Value="1">Report grouping</asp:ListItem>
        </asp:DropDownList>
    </asp:Panel>
    <table>
        <tr>
            <td><asp:Label ID="lb7" runat="server" /></td>
            <td>
                <asp:DropDownList ID="RdoDocs_DdlDay" runat="server" />
                <asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" />
                <asp:DropDownList ID="RdoDocs_DdlYear" runat="server" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="RdoDocs_DdlDay" Text="*" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="RdoDocs_DdlMonth" Text="*" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="RdoDocs_DdlYear" Text="*" />
            </td>
            <td><asp:Label ID="lb4" runat="server" /></td>
            <td><asp:DropDownList ID="ddlMaterialGroup" runat="server" AutoPostBack="true" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="lb8" runat="server" /></td>
            <td>
                <asp:DropDownList ID="RdoDues_DdlDay" runat="server" />
                <asp:DropDownList ID="RdoDues_DdlMonth" runat="server" />
                <asp:DropDownList ID="RdoDues_DdlYear" runat="server" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator4" runat="server" ControlToValidate="RdoDues_DdlDay" Text="*" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator5" runat="server" ControlToValidate="RdoDues_DdlMonth" Text="*" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator6" runat="server" ControlToValidate="RdoDues_DdlYear" Text="*" />
            </td>
            <td><asp:Label ID="lb5" runat="server" /></td>
            <td><asp:DropDownList ID="ddlMaterialDept" runat="server" /></td>
        </tr>
        <tr>
            <td colspan="2"><asp:CheckBox ID="cbMaterialHasMovement" runat="server" /> <asp:Label ID="lb9" runat="server" /></td>
            <td><asp:Label ID="lb6" runat="server" /></td>
            <td><asp:TextBox ID="txtMaterialCode" runat="server" /></td>
        </tr>
    </table>
    <button id="btnSearch" runat="server" type="submit"></button>
    <button id="btnExportExcel" runat="server" type="submit"></button>
    <div id="xButton" runat="server"></div>
    <%-- the result table's headers: PrepareColumns writes their texts into responseText --%>
    <asp:Label ID="lh1" runat="server" Visible="false" />
    <asp:Label ID="lh2" runat="server" Visible="false" />
    <asp:Label ID="lh3" runat="server" Visible="false" />
    <div id="responseText" runat="server"></div>
    <asp:Label ID="msgResponse" runat="server" />
</form>
<script>
    // "Select All" (chks_11, written by ShopInfo) ticks or clears every inventory box (chks_12).
    document.addEventListener('change', function (e) {
        if (e.target.id === 'chks_11') {
            document.querySelectorAll('.chks_12').forEach(function (box) { box.checked = e.target.checked; });
        }
    });
</script>
</body>
</html>
