<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Main_showError" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>错误</title></head>
<body>
  <form id="form1" runat="server">
    <h3><asp:Label ID="lblTitle" runat="server" Text="出错了" /></h3>
    <p><asp:Label ID="Label1" runat="server" Text="<%# mRm.GetString(&quot;S00066&quot;) %>" /> <asp:Label ID="lblNumber" runat="server" /></p>
    <p><asp:Label ID="Label2" runat="server" Text="<%# mRm.GetString(&quot;S00067&quot;) %>" /> <asp:Label ID="lblError" runat="server" /></p>
    <p><asp:Label ID="lblDesc" runat="server" /></p>
    <input type="button" value="关闭" onclick="window.close()" />
  </form>
</body>
</html>
