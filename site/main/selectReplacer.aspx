<%@ Page AutoEventWireup="false" Inherits="ESWeb10.selectReplacer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title><%# mRm.GetString("S00026") %></title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="Form1" runat="server">
    <h3><%# mRm.GetString("S00026") %></h3>
    <asp:DropDownList ID="cboReplacer" runat="server" />
    <input type="button" value="<%# mRm.GetString("S00098") %>"
      onclick="window.location.href='Frameset.aspx?conid=' + encodeURIComponent(document.getElementById('cboReplacer').value)" />
  </form>
</body>
</html>
