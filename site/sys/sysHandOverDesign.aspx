<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysHandOverDesign" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>移交设计权限</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function $(id) { return document.getElementById(id); }
    function showTab(n) { $('tab1').style.display = n == 1 ? '' : 'none'; $('tab2').style.display = n == 2 ? '' : 'none'; }
    // The sentence names the chosen successor.
    function showName() {
      var s = $('selUser');
      $('lblName').innerText = $('lblName').innerText.replace(/\[[^\[\]]*\]$/, '[' + (s.selectedIndex < 0 ? '' : s.options[s.selectedIndex].text) + ']');
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table><tr>
      <td id="tdTab1" runat="server" onclick="showTab(1)"><span id="lblTab1" runat="server">移交对象</span></td>
      <td id="tdTab2" runat="server" onclick="showTab(2)"><span id="lblTab2" runat="server">设计权限</span></td>
    </tr></table>
    <div id="tab1" runat="server">
      移交人 <asp:TextBox ID="txtFromName" runat="server" /><br />
      接收人 <select id="selUser" runat="server" onchange="showName()"></select><br />
      <span id="lblName" runat="server"></span><br />
      <asp:TextBox ID="txtDesc" runat="server" Rows="3" Columns="50" />
    </div>
    <div id="tab2" runat="server">
      <div id="divRoles" runat="server"><asp:DataGrid ID="grd" runat="server" AutoGenerateColumns="false">
        <Columns>
          <asp:BoundColumn DataField="type" HeaderText="类型" />
          <asp:BoundColumn DataField="name" HeaderText="名称" />
          <asp:BoundColumn DataField="acl" HeaderText="权限" />
        </Columns>
      </asp:DataGrid></div>
    </div>
    <asp:Button ID="btnOk" runat="server" Text="确定" />
    <asp:Button ID="btnCancel" runat="server" Text="取消" />
    <asp:LinkButton ID="refreshSelf" runat="server" />
    <input type="hidden" id="hidId" runat="server" />
    <input type="hidden" id="hidUserIds" runat="server" />
    <input type="hidden" id="hidUserNames" runat="server" />
  </form>
</body>
</html>
