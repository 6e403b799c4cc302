<%@ Page AutoEventWireup="false" Inherits="ESWeb10.main_userreq" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>用户注册</title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="Form1" runat="server">
    <p><asp:Label ID="lblInfo" runat="server" /></p>
    <asp:Panel ID="panInfo" runat="server">
      <asp:RadioButton ID="rdoOuter" runat="server" GroupName="uType" AutoPostBack="true" Checked="true" />
      <asp:RadioButton ID="rdoInner" runat="server" GroupName="uType" AutoPostBack="true" />
      <table>
        <tr><td><%# mRm.GetString("S00321") %></td><td><asp:TextBox ID="txtName" runat="server" />
          <asp:RequiredFieldValidator ID="rquName" runat="server" ControlToValidate="txtName" Text="*" EnableClientScript="false" /></td></tr>
        <tr><td><%# mRm.GetString("S00322") %></td><td><asp:TextBox ID="txtLogin" runat="server" />
          <asp:RequiredFieldValidator ID="rquLogin" runat="server" ControlToValidate="txtLogin" Text="*" EnableClientScript="false" />
          <asp:TextBox ID="txtfuncNameOld" runat="server" Visible="false" /></td></tr>
        <tr><td><%# mRm.GetString("S00323") %></td><td><asp:TextBox ID="txtPwd" runat="server" TextMode="Password" /></td></tr>
        <tr id="tCom" runat="server"><td><%# mRm.GetString("S00324") %></td><td><asp:TextBox ID="txtCompany" runat="server" />
          <asp:RequiredFieldValidator ID="rquCom" runat="server" ControlToValidate="txtCompany" Text="*" EnableClientScript="false" /></td></tr>
        <tr id="tAddr" runat="server"><td><%# mRm.GetString("S00325") %></td><td><asp:TextBox ID="txtAddress" runat="server" />
          <asp:RequiredFieldValidator ID="rquAddr" runat="server" ControlToValidate="txtAddress" Text="*" EnableClientScript="false" /></td></tr>
        <tr id="tZipCode" runat="server"><td><%# mRm.GetString("S00326") %></td><td><asp:TextBox ID="txtZipcode" runat="server" /></td></tr>
        <tr id="tTele" runat="server"><td><%# mRm.GetString("S00327") %></td><td><asp:TextBox ID="txtTelePhone" runat="server" />
          <asp:RequiredFieldValidator ID="rquTele" runat="server" ControlToValidate="txtTelePhone" Text="*" EnableClientScript="false" /></td></tr>
        <tr id="tDept" runat="server"><td><%# mRm.GetString("S00328") %></td><td><asp:TextBox ID="txtDept" runat="server" />
          <asp:RequiredFieldValidator ID="rquDept" runat="server" ControlToValidate="txtDept" Text="*" EnableClientScript="false" /></td></tr>
        <tr><td><%# mRm.GetString("S00329") %></td><td><asp:TextBox ID="txtMobile" runat="server" /></td></tr>
        <tr><td><%# mRm.GetString("S00330") %></td><td><asp:TextBox ID="txtEmail" runat="server" />
          <asp:RequiredFieldValidator ID="rquEmail" runat="server" ControlToValidate="txtEmail" Text="*" EnableClientScript="false" />
          <asp:RegularExpressionValidator ID="rguEmail" runat="server" ControlToValidate="txtEmail" Text="*" EnableClientScript="false"
            ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" /></td></tr>
        <tr><td><%# mRm.GetString("S00331") %></td><td><asp:TextBox ID="txtattribute" runat="server" /></td></tr>
      </table>
      <asp:Button ID="btnSubmit" runat="server" />
      <asp:Button ID="btnReset" runat="server" CausesValidation="false" />
      <asp:ValidationSummary ID="sumInfo" runat="server" EnableClientScript="false" />
    </asp:Panel>
    <asp:Button ID="btnBack" runat="server" CausesValidation="false" />
  </form>
</body>
</html>
