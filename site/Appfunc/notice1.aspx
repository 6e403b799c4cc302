<%@ Page AutoEventWireup="false" Inherits="ESWeb10.notice1" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>公告</title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="Form1" runat="server">
    <h2><asp:Label ID="lblTitle" runat="server" /></h2>
    <div class="date"><asp:Label ID="lblSend_Date" runat="server" /></div>
    <div class="content"><asp:Label ID="lblBody" runat="server" /></div>
  </form>
</body>
</html>
