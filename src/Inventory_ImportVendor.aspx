<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Inventory_ImportVendor.aspx.vb" Inherits="Inventory_ImportVendor" %>

<!DOCTYPE html>
<html>
<head runat="server">
    <title>Import Vendor</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:FileUpload ID="FileUpload1" runat="server" />
        <asp:Button ID="btnUpload" runat="server" Text="Upload" />
        <asp:GridView ID="GridView1" runat="server" />
        <div id="myTable" runat="server"></div>
    </form>
</body>
</html>
