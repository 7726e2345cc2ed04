<%@ Page Language="C#" AutoEventWireup="false" Inherits="ValreMex.ExchangeRate" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><meta charset="utf-8" /><title>Exchange rates</title></head>
<body>
  <form id="form1" runat="server">
    <h1>Exchange rates</h1>
    <p><label for="ddlGroupName">Exchange group</label> <asp:DropDownList ID="ddlGroupName" runat="server" AutoPostBack="true" /></p>
    <p>Main currency: <span id="currencyInfo" runat="server"></span></p>
    <p><label for="ddlCurrencyName">Currency</label> <asp:DropDownList ID="ddlCurrencyName" runat="server" /></p>
    <p><label for="txtExchangeRate">Exchange rate</label> <asp:TextBox ID="txtExchangeRate" runat="server" /></p>
    <p><label for="txtRatio">Ratio</label> <asp:TextBox ID="txtRatio" runat="server" /></p>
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
