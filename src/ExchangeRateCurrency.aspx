<%@ Page Language="C#" AutoEventWireup="false" Inherits="ValreMex.ExchangeRateCurrency" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><meta charset="utf-8" /><title>Currencies</title></head>
<body>
  <form id="form1" runat="server">
    <h1>Currencies</h1>
    <p><label for="txtCurrencyName">Currency name</label> <asp:TextBox ID="txtCurrencyName" runat="server" /></p>
    <p><label for="txtCurrencyShortName">Short name</label> <asp:TextBox ID="txtCurrencyShortName" runat="server" /></p>
    <p><label for="txtCountryName">Country</label> <asp:TextBox ID="txtCountryName" runat="server" /></p>
    <p><label for="txtOrdering">Ordering</label> <asp:TextBox ID="txtOrdering" runat="server" /></p>
    <p>
      <asp:Button ID="btAdd" runat="server" Text="Add" />
      <asp:Button ID="btUpdate" runat="server" Text="Update" Visible="false" />
      <asp:Button ID="btCancel" runat="server" Text="Cancel" Visible="false" />
    </p>
    <div id="ResultMsg" runat="server"></div>
    <div id="OutputString" runat="server"></div>
  </form>
</body>
</html>
