<%@ Page Language="C#" AutoEventWireup="false" Inherits="ValreMex.MappingDatabaseBrand" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><meta charset="utf-8" /><title>Brand databases</title></head>
<body>
  <form id="form1" runat="server">
    <h1>Brand databases</h1>
    <p><label for="txtDept">Code</label> <asp:TextBox ID="txtDept" runat="server" /></p>
    <p><label for="txtFACI">Brand name</label> <asp:TextBox ID="txtFACI" runat="server" /></p>
    <p><label for="txtWHLO">IP address</label> <asp:TextBox ID="txtWHLO" runat="server" /></p>
    <p><label for="txtORTP">Database</label> <asp:TextBox ID="txtORTP" runat="server" /></p>
    <p><label for="ddlShop">Status</label>
      <asp:DropDownList ID="ddlShop" runat="server">
        <asp:ListItem Value="1" Text="Active" />
        <asp:ListItem Value="0" Text="Inactive" />
      </asp:DropDownList>
    </p>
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
