<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_downLoadXL" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>下载报表</title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="Form1" runat="server">
    <p><asp:Label ID="l1" runat="server" /></p>
    <iframe src="showRt.aspx" style="width:100%;height:400px;border:0"></iframe>
  </form>
</body>
</html>
