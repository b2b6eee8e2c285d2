<%@ Page Language="C#" AutoEventWireup="false" Inherits="PharmacyStore_PharmacyStorePrint" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>Pharmacy Store Print</title>
</head>
<body>
    <form id="frmPrintPreview" runat="server">
        <div id="DivTitle" runat="server"><span id="spTitle" runat="server"></span></div>
        <div id="PrintAreaDiv" runat="server"></div>
    </form>
</body>
</html>
