<%@ Page AutoEventWireup="false" Inherits="ESWeb10.GlobalInfo" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>单位信息</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function showTab(n) {
      document.getElementById('tab1').style.display = n == 1 ? '' : 'none';
      document.getElementById('tab2').style.display = n == 2 ? '' : 'none';
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table id="t" runat="server"><tr>
      <td id="tdTab1" runat="server" class="tab" onclick="showTab(1)">基本资料</td>
      <td id="tdTab2" runat="server" class="tab" onclick="showTab(2)">财务信息</td>
    </tr></table>
    <div id="tab1" runat="server">
      <table>
        <tr><td>单位名称</td><td><input type="text" id="txtName" runat="server" /></td></tr>
        <tr><td>地址</td><td><input type="text" id="txtAddress" runat="server" /></td></tr>
        <tr><td>邮编</td><td><input type="text" id="txtCode" runat="server" /></td></tr>
        <tr><td>电话</td><td><input type="text" id="txtPhone" runat="server" /></td></tr>
        <tr><td>传真</td><td><input type="text" id="txtFax" runat="server" /></td></tr>
        <tr><td>电子邮件</td><td><input type="text" id="txtEmail" runat="server" /></td></tr>
        <tr><td>网址</td><td><input type="text" id="txtWeb" runat="server" /></td></tr>
      </table>
    </div>
    <div id="tab2" runat="server">
      <table>
        <tr><td>开户银行</td><td><input type="text" id="txtBank" runat="server" /></td></tr>
        <tr><td>银行帐号</td><td><input type="text" id="txtBankAccount" runat="server" /></td></tr>
        <tr><td>税号</td><td><input type="text" id="txtTax" runat="server" /></td></tr>
        <tr><td>法人代表</td><td><input type="text" id="txtJPerson" runat="server" /></td></tr>
        <tr><td>结账日</td><td><select id="selDay" runat="server"></select> 日 <select id="selTime" runat="server"></select> 时</td></tr>
      </table>
    </div>
    <asp:Button ID="btnOk" runat="server" Text="保存" />
  </form>
</body>
</html>
