<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysShowGrd" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>列表</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function $(id) { return document.getElementById(id); }
    function whenReady(fn) { if (document.readyState == 'loading') document.addEventListener('DOMContentLoaded', fn); else fn(); }
    function isDept() { return $('hidType').value == 'dept'; }
    // The data cells of a grid row (row 0 is the header).
    function cell(row, i) { var r = $('grd').rows[row]; return r ? r.cells[i].innerText.replace(/^\s+|\s+$/g, '') : ''; }
    function curRow() { return parseInt($('hidCurruntRow').value || '0', 10) + 1; }
    // Marks row rowNo as the current one; the row's own script may hide Delete again afterwards.
    function setRow(rowNo, selColor, outColor) {
      rowNo = parseInt(rowNo, 10);
      var t = $('grd');
      if (!t || rowNo < 1) return;
      for (var i = 1; i < t.rows.length; i++) t.rows[i].style.backgroundColor = (i == rowNo ? selColor : outColor);
      $('hidCurruntRow').value = rowNo - 1;
      $('btnDelete').style.display = '';
    }
    // Ticked rows (or the current row) as "id|name,...".
    function selIds() {
      var l = [], t = $('grd'), idCol = isDept() ? 5 : 1;
      for (var i = 1; i < t.rows.length; i++) {
        var c = t.rows[i].cells[0].getElementsByTagName('input')[0];
        if (c && c.checked) l.push(cell(i, idCol) + '|' + cell(i, 2));
      }
      if (l.length == 0 && t.rows.length > 1) l.push(cell(curRow(), idCol) + '|' + cell(curRow(), 2));
      return l.join(',');
    }
    function beforeDelete() {
      if ($('hidisDel').value == '') $('hidSelIds').value = selIds();
      return $('hidSelIds').value != '';
    }
    // The server's answer to a delete: ask, then delete for good.
    function setDel(ids, names, fails) {
      whenReady(function () {
        if (fails != '') alert('系统内置用户不能删除：' + fails);
        if (ids == '' || !confirm('确定删除：' + names + '？')) { $('hidSelIds').value = ''; return; }
        $('hidSelIds').value = ids;
        $('hidisDel').value = '1';
        $('btnDelete').click();
      });
    }
    function openDialog(url) {
      var f = $('dlg');
      f.src = url;
      f.style.display = '';
    }
    function closeDialog() { $('dlg').style.display = 'none'; $('dlg').src = 'about:blank'; }
    // A new department under the listed one, or the current row's.
    function openDept(isNew) {
      if (isNew) openDialog('sysDept.aspx?superDeptId=' + $('hidDeptId').value + '&superDeptName=' + encodeURIComponent($('hidDeptName').value) + '&isOuter=' + $('hidIsOuter').value);
      else openDialog('sysDept.aspx?dept=' + encodeURIComponent(cell(curRow(), 2)) + '&isOuter=' + cell(curRow(), 4));
    }
    function openDeptAdmin() { openDialog('sysDeptAdmin.aspx?deptId=' + cell(curRow(), 5) + '&deptName=' + encodeURIComponent(cell(curRow(), 2))); }
    function openHandOver(page) { openDialog(page + '?userId=' + cell(curRow(), 1) + '&userName=' + encodeURIComponent(cell(curRow(), 2))); }
    function ReturnDeptsSet(ok) {
      closeDialog();
      if (ok) window.parent.location.href = '../sys/sysDeptsSet.aspx';
    }
    function AfterDeptAdmin() { closeDialog(); __doPostBack('refreshSelf', ''); }
    whenReady(function () {
      $('btnNew').style.display = isDept() ? '' : 'none';
      if (!isDept()) $('btnProp').style.display = 'none';
    });
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <div>
      <input type="button" id="btnNew" value="新增" onclick="openDept(true)" />
      <input type="button" id="btnProp" runat="server" value="属性" onclick="openDept(false)" />
      <asp:Button ID="btnDelete" runat="server" Text="删除" OnClientClick="if (!beforeDelete()) return false;" />
      <input type="button" id="btnDeptAdmin" runat="server" value="部门管理员" onclick="openDeptAdmin()" />
      <asp:Button ID="btnUnLock" runat="server" Text="解锁" />
      <asp:Button ID="btnClearPwd" runat="server" Text="清空密码" />
      <input type="button" id="btnHandOverJob" runat="server" value="移交工作" onclick="openHandOver('sysHandOverJob.aspx')" />
      <input type="button" id="btnHandOverDesign" runat="server" value="移交设计" onclick="openHandOver('sysHandOverDesign.aspx')" />
    </div>
    <asp:DataGrid ID="grd" runat="server" AllowPaging="True" AllowSorting="True" OnSortCommand="dataGridSort">
      <PagerStyle Visible="False" />
      <Columns>
        <asp:TemplateColumn><ItemTemplate><input type="checkbox" onclick="event.stopPropagation()" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <div>
      共 <asp:Label ID="lblRecordNum" runat="server" /> 条
      <asp:LinkButton ID="btnFirst" runat="server" CommandArgument="first" OnCommand="PageChange">首页</asp:LinkButton><asp:Label ID="lblFirst" runat="server" Text="首页" />
      <asp:LinkButton ID="btnPre" runat="server" CommandArgument="pre" OnCommand="PageChange">上一页</asp:LinkButton><asp:Label ID="lblPre" runat="server" Text="上一页" />
      <asp:LinkButton ID="btnNext" runat="server" CommandArgument="next" OnCommand="PageChange">下一页</asp:LinkButton><asp:Label ID="lblNext" runat="server" Text="下一页" />
      <asp:LinkButton ID="btnLast" runat="server" CommandArgument="last" OnCommand="PageChange">末页</asp:LinkButton><asp:Label ID="lblLast" runat="server" Text="末页" />
      第 <asp:Label ID="lblCurPage" runat="server" />/<asp:Label ID="lblPageNum" runat="server" /> 页
      <asp:TextBox ID="txtCurPage" runat="server" Columns="3" /> <asp:Button ID="btnGo" runat="server" Text="转到" />
      <asp:LinkButton ID="refreshSelf" runat="server" />
    </div>
    <input type="hidden" id="hidType" runat="server" />
    <input type="hidden" id="hidDeptName" runat="server" />
    <input type="hidden" id="hidDeptId" runat="server" />
    <input type="hidden" id="hidCurruntRow" runat="server" />
    <input type="hidden" id="hidIsOuter" runat="server" />
    <input type="hidden" id="hidSelIds" runat="server" />
    <input type="hidden" id="hidisDel" runat="server" />
    <iframe id="dlg" name="dlg" src="about:blank" style="display:none; position:absolute; left:40px; top:40px; width:560px; height:420px; background:#fff; border:1px solid #888"></iframe>
  </form>
</body>
</html>
