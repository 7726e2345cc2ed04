<%@ Page Language="C#" AutoEventWireup="false" Inherits="ValreMex._Default" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>ValreMex</title></head>
<body>
  <form id="form1" runat="server">
    <h1>ValreMex</h1>
    <ul>
      <li><a href="ExchangeRateCurrency.aspx">Currencies</a></li>
      <li><a href="ExchangeRateCurrencyGroup.aspx">Exchange groups</a></li>
      <li><a href="ExchangeRate.aspx">Exchange rates</a></li>
      <li><a href="MappingDatabaseBrand.aspx">Brand databases</a></li>
      <li><a href="MappingSupplierMaterialCode.aspx">Supplier material codes</a></li>
      <li><a href="SynMasterMembers.aspx">Sync members</a></li>
      <li><a href="ValreMexs.aspx">Sync materials and vendors</a></li>
    </ul>
  </form>
</body>
</html>
