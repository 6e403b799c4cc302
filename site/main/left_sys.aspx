<%@ Page AutoEventWireup="false" Inherits="ESWeb10.main_left_sys" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="Form1" runat="server"></form>
</body>
</html>
