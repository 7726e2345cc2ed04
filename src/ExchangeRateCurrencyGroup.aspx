<%@ Page Language="C#" AutoEventWireup="false" Inherits="ValreMex.ExchangeRateCurrencyGroup" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><meta charset="utf-8" /><title>Exchange groups</title></head>
<body>
  <form id="form1" runat="server">
    <h1>Exchange groups</h1>
    <p><label for="txtCurrencyName">Group name</label> <asp:TextBox ID="txtCurrencyName" runat="server" /></p>
    <p>Start date <span id="date_startdate" runat="server"></span></p>
    <p>End date <span id="date_enddate" runat="server"></span></p>
    <p><label for="ddlCurrency">Main currency</label> <asp:DropDownList ID="ddlCurrency" runat="server" /></p>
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
