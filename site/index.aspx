<%@ Page AutoEventWireup="false" Inherits="ESWeb10.index" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>登录</title>
  <link rel="stylesheet" href="css/site.css" />
  <script type="text/javascript">
    // The verify code must be filled in, and the server must accept it, before the form posts.
    function onCheckVfCode() {
      var t = document.getElementById('txtVerifyCode');
      if (!t) return true;
      if (t.value.replace(/\s/g, '') === '') { alert('请输入验证码。'); t.focus(); return false; }
      var r = vfCodeRequest('sType=1&sSendVfCode=' + encodeURIComponent(t.value));
      if (!r.isOk) { alert(r.errMsg); loadVfCode(); t.focus(); return false; }
      return true;
    }
    function vfCodeRequest(q) {
      var x = new XMLHttpRequest();
      x.open('GET', 'requesturl/getImgCode.aspx?' + q + '&t=' + new Date().getTime(), false);
      x.send(null);
      return JSON.parse(x.responseText);
    }
    // Asks the server for a new verify-code picture.
    function loadVfCode() {
      var img = document.getElementById('imgVerifyCode');
      if (!img) return;
      var r = vfCodeRequest('sType=0');
      if (r.isOk) img.src = r.oImg; else img.alt = r.errMsg;
    }
    window.addEventListener('load', loadVfCode);
    // Shows the notice list (appSetting showNews).
    function showMIndex() {
      var p = document.getElementById('pList');
      if (p) p.style.display = '';
    }
    function toggleOtp(chk) {
      document.getElementById('txtOtpAuth').style.display = chk.checked ? '' : 'none';
    }
  </script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="Panel1" runat="server" CssClass="login">
      <h2>用户登录</h2>
      <table>
        <tr id="trDBServer" runat="server"><td>服务器</td></tr>
        <tr id="trDBServer1" runat="server"><td>
          <asp:TextBox ID="txtServerName" runat="server" />
          <asp:RequiredFieldValidator ID="Requiredfieldvalidator1" runat="server" ControlToValidate="txtServerName" ErrorMessage="*" EnableClientScript="false" />
        </td></tr>
        <tr id="trDB" runat="server"><td>数据库</td></tr>
        <tr id="trDB1" runat="server"><td>
          <asp:TextBox ID="txtDB" runat="server" />
          <asp:RequiredFieldValidator ID="Requiredfieldvalidator2" runat="server" ControlToValidate="txtDB" ErrorMessage="*" EnableClientScript="false" />
        </td></tr>
        <tr><td>用户名</td></tr>
        <tr><td>
          <asp:TextBox ID="txtUid" runat="server" />
          <asp:RequiredFieldValidator ID="rfvUid" runat="server" ControlToValidate="txtUid" ErrorMessage="*" EnableClientScript="false" />
        </td></tr>
        <tr><td>密码</td></tr>
        <tr><td><asp:TextBox ID="txtPwd" runat="server" TextMode="Password" /></td></tr>
      </table>
      <asp:Panel ID="pnlVerifyCode" runat="server">
        验证码 <input type="text" id="txtVerifyCode" name="txtVerifyCode" size="6" />
        <img id="imgVerifyCode" alt="" onclick="loadVfCode()" />
      </asp:Panel>
      <asp:Panel ID="pnlUseOtpAuth" runat="server">
        <asp:CheckBox ID="chkOtpAuth" runat="server" Text="动态密码" onclick="toggleOtp(this)" />
        <asp:TextBox ID="txtOtpAuth" runat="server" />
      </asp:Panel>
      <table>
        <tr id="trChkWorkByReplacer" runat="server"><td><asp:CheckBox ID="chkWorkByReplacer" runat="server" Text="代理他人工作" /></td></tr>
      </table>
      <input type="button" id="btnSubmit" runat="server" value="登录" causesvalidation="false" />
      <a id="re" href="main/userreq.aspx" style="display:none">注册新用户</a>
      <asp:Panel ID="p" runat="server">
        <asp:Label ID="lblStatus" runat="server" CssClass="status" />
      </asp:Panel>
    </asp:Panel>
    <asp:Panel ID="pList" runat="server" Visible="false" CssClass="notices">
      <h3>公告</h3>
      <asp:Label ID="lblNotice" runat="server" />
      <asp:Panel ID="pnlNoticeList" runat="server"><a href="Appfunc/noticeList.aspx" target="_blank">更多…</a></asp:Panel>
    </asp:Panel>
  </form>
</body>
</html>
