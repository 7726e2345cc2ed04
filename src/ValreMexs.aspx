<%@ Page Language="C#" AutoEventWireup="false" Inherits="ValreMex.ValreMexs" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Sync materials and vendors</title></head>
<body>
  <form id="form1" runat="server">
    <h1>Sync materials and vendors</h1>
    <p><asp:CheckBox ID="chkMaterial" runat="server" /> <label for="chkMaterial">Material</label></p>
    <p><asp:CheckBox ID="chkVendor" runat="server" /> <label for="chkVendor">Vendor</label></p>
    <p><asp:Button ID="btnSynMaster" runat="server" Text="Sync Master" /></p>
    <p><label for="txtResultText">Result</label><br /><asp:TextBox ID="txtResultText" runat="server" TextMode="MultiLine" Rows="12" Columns="80" /></p>
    <div id="resultText" runat="server"></div>
  </form>
</body>
</html>
