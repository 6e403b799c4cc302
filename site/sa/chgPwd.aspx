<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sa_chgPwd" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>修改密码</title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="Form1" runat="server">
    <h3>修改密码</h3>
    <p><asp:Label ID="lbl" runat="server" CssClass="status" /><asp:Label ID="lblCannotchgPwd" runat="server" CssClass="status" /></p>
    <table id="t" runat="server">
      <tr><td>原密码</td><td><asp:TextBox ID="txtOldPwd" runat="server" TextMode="Password" /></td></tr>
      <tr><td>新密码</td><td><asp:TextBox ID="txtNewPwd" runat="server" TextMode="Password" /></td></tr>
      <tr><td>确认新密码</td><td><asp:TextBox ID="txtNewPwd1" runat="server" TextMode="Password" /></td></tr>
      <tr><td></td><td><input type="button" id="btnOk" runat="server" value="确定" causesvalidation="false" /></td></tr>
    </table>
    <asp:Label ID="lblStatus" runat="server" CssClass="status" />
  </form>
</body>
</html>
