<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysHandOverJob" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>移交工作</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function $(id) { return document.getElementById(id); }
    function showTab(n) { $('tab1').style.display = n == 1 ? '' : 'none'; $('tab2').style.display = n == 2 ? '' : 'none'; }
    function selectUsers() {
      window.open('selectUsers.aspx?isShowChecked=1&isAllowOuter=' + $('hidOuter').value + '&Ids=' + $('hidUserIds').value, 'pickUsers', 'width=640,height=520');
    }
    // The users picked as successors: each template then offers them.
    function SetSelectUsers(ids, names) {
      $('hidUserIds').value = ids;
      $('hidUserNames').value = names;
      __doPostBack('refreshSelf', '');
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table><tr>
      <td id="tdTab1" runat="server" onclick="showTab(1)"><span id="lblTab1" runat="server">移交对象</span></td>
      <td id="tdTab2" runat="server" onclick="showTab(2)"><span id="lblTab2" runat="server">工作</span></td>
    </tr></table>
    <div id="tab1" runat="server">
      移交人 <asp:TextBox ID="txtFromName" runat="server" /><br />
      接收人 <asp:TextBox ID="txtToName" runat="server" /> <input type="button" id="btnSelDept" runat="server" value="..." onclick="selectUsers()" /><br />
      <asp:TextBox ID="txtDesc" runat="server" Rows="3" Columns="50" />
    </div>
    <div id="tab2" runat="server">
      <div id="divRoles" runat="server">
        <asp:DataGrid ID="grd" runat="server" AutoGenerateColumns="False">
          <Columns>
            <asp:TemplateColumn><ItemTemplate> <asp:Label ID="lblTmpId" runat="server" Text='<%# Eval("tmpId") %>' /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="tmpName" HeaderText="模板" />
            <asp:TemplateColumn HeaderText="接收人"><ItemTemplate> <asp:DropDownList ID="ddlUser" runat="server" /></ItemTemplate></asp:TemplateColumn>
          </Columns>
        </asp:DataGrid>
      </div>
    </div>
    <asp:Button ID="btnOk" runat="server" Text="确定" />
    <asp:Button ID="btnCancel" runat="server" Text="取消" />
    <asp:LinkButton ID="refreshSelf" runat="server" />
    <input type="hidden" id="hidId" runat="server" />
    <input type="hidden" id="hidUserIds" runat="server" />
    <input type="hidden" id="hidUserNames" runat="server" />
    <input type="hidden" id="hidOuter" runat="server" />
  </form>
</body>
</html>
