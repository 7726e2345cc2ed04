<%@ Page Language="C#" AutoEventWireup="false" Inherits="ValreMex.SynMasterMembers" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Sync members</title></head>
<body>
  <form id="form1" runat="server">
    <h1>Sync members</h1>
    <p><asp:CheckBox ID="chkMember" runat="server" /> <label for="chkMember">Member</label></p>
    <p><asp:Button ID="btnSynMaster" runat="server" Text="Sync Master" /></p>
    <p><label for="txtResultText">Result</label><br /><asp:TextBox ID="txtResultText" runat="server" TextMode="MultiLine" Rows="12" Columns="80" /></p>
    <div id="resultText" runat="server"></div>
  </form>
</body>
</html>
