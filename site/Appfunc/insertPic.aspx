<%@ Page AutoEventWireup="false" Inherits="ESWeb10.insertPic" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>插入图片</title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="Form1" runat="server">
  </form>
</body>
</html>
