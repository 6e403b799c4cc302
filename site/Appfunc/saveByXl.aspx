<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_saveByXl" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>用 Excel 填报</title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="Form1" runat="server">
    <ol>
      <li><asp:Label ID="l1" runat="server" /></li>
      <li><asp:Label ID="l2" runat="server" /></li>
      <li><asp:Label ID="l3" runat="server" /></li>
      <li><asp:Label ID="l4" runat="server" /></li>
      <li><asp:Label ID="l5" runat="server" /></li>
    </ol>
    <input type="hidden" id="txtConnId" runat="server" />
    <input type="hidden" id="txtUserId" runat="server" />
  </form>
</body>
</html>
