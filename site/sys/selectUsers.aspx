<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysSelectUsers" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>选择用户</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function $(id) { return document.getElementById(id); }
    function cell(r, i) { return r.cells[i].innerText.replace(/^\s+|\s+$/g, ''); }
    // The ticked users of the grid join hidInfo ("id|name|dept|login,..."); the lists follow it.
    function GetSelectUsers() {
      var info = $('hidInfo').value ? $('hidInfo').value.split(',') : [], t = $('grd');
      for (var i = 1; t && i < t.rows.length; i++) {
        var r = t.rows[i], id = cell(r, 1), c = r.cells[0].getElementsByTagName('input')[0];
        info = info.filter(function (s) { return s.split('|')[0] != id; });
        if (c.checked) info.push([id, cell(r, 2), cell(r, 4), cell(r, 3)].join('|'));
      }
      $('hidInfo').value = info.join(',');
      var col = function (k) { return info.map(function (s) { return s.split('|')[k]; }).join(','); };
      $('hidIds').value = col(0); $('hidNames').value = col(1); $('hidDNames').value = col(2); $('hidLogin').value = col(3);
      $('txtNames').value = col(1);
    }
    // A department picked in the tree: its users.
    function pickDept(node) {
      $('hidIndex').value = node.getAttribute('data-index');
      $('hidrootDeptId').value = '';
      __doPostBack('refreshSelf', '');
    }
    function doOk() {
      GetSelectUsers();
      window.opener.SetSelectUsers($('hidIds').value, $('hidNames').value, $('hidLogin').value, $('hidDNames').value);
      window.close();
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table style="width:100%"><tr>
      <td style="vertical-align:top; width:180px"><ie:TreeView ID="tvTreeView" runat="server" onselectedindexchange="pickDept(node)" /></td>
      <td style="vertical-align:top">
        <div id="divUsers" runat="server">
          <asp:DataGrid ID="grd" runat="server">
            <Columns>
              <asp:TemplateColumn><ItemTemplate> <input type="checkbox" id="chk" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
          </asp:DataGrid>
        </div>
      </td>
    </tr></table>
    已选 <asp:TextBox ID="txtNames" runat="server" ReadOnly="true" Columns="50" />
    <input type="button" value="确定" onclick="doOk()" /> <input type="button" value="取消" onclick="window.close()" />
    <asp:LinkButton ID="refreshSelf" runat="server" />
    <input type="hidden" id="hidIds" runat="server" />
    <input type="hidden" id="hidNames" runat="server" />
    <input type="hidden" id="hidDNames" runat="server" />
    <input type="hidden" id="hidLogin" runat="server" />
    <input type="hidden" id="hidrootDeptId" runat="server" />
    <input type="hidden" id="hidIndex" runat="server" />
    <input type="hidden" id="hidbuiltInIds" runat="server" />
    <input type="hidden" id="hidInfo" runat="server" />
  </form>
</body>
</html>
