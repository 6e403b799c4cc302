<%@ Page AutoEventWireup="false" Inherits="ESWeb10.preHead" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title></head>
<body>
  <form id="Form1" runat="server">
  </form>
</body>
</html>
