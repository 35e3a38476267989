<%@ Page AutoEventWireup="false" Inherits="Inventory_Report_CRPrintBarcode" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Print barcode</title></head>
<body>
    <form id="form1" runat="server">
        <div id="resultText" runat="server"></div>
    </form>
</body>
</html>
