<%@ Page Language="C#" AutoEventWireup="false" Inherits="ValreMex.MappingSupplierMaterialCode" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><meta charset="utf-8" /><title>Supplier material codes</title></head>
<body>
  <form id="form1" runat="server">
    <h1>Supplier material codes</h1>
    <p><label for="ddlGroupMaterials">Material group</label> <asp:DropDownList ID="ddlGroupMaterials" runat="server" AutoPostBack="true" AppendDataBoundItems="true"><asp:ListItem Value="-1" Text="All" /></asp:DropDownList></p>
    <p><label for="ddlDeptMaterials">Material department</label> <asp:DropDownList ID="ddlDeptMaterials" runat="server" AutoPostBack="true"><asp:ListItem Value="-1" Text="All" /></asp:DropDownList></p>
    <div id="OutputString" runat="server"></div>
    <p><asp:Button ID="btnUpdateMapping" runat="server" Text="Save" /></p>
  </form>
</body>
</html>
