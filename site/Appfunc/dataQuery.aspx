<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_dataQuery" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10" Assembly="ESWeb10.Part006" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title><link rel="stylesheet" href="../css/site.css" />
<script type="text/javascript">
  // A click on a row shows the row's actions that sit in hidden cells (lock/open, delete process).
  document.onclick = function (e) {
    var m = document.getElementById('rowMenu'), tr = e.target.closest ? e.target.closest('#dbGrid1 tr') : null;
    m.style.display = 'none';
    if (!tr || e.target.tagName == 'A' || e.target.tagName == 'INPUT') return;
    m.innerHTML = '';
    var cells = tr.querySelectorAll('td[menuId]');
    for (var i = 0; i < cells.length; i++)
      if (cells[i].style.display == 'none' && cells[i].firstElementChild) m.appendChild(cells[i].firstElementChild.cloneNode(true));
    if (!m.firstChild) return;
    m.style.left = e.pageX + 'px'; m.style.top = e.pageY + 'px'; m.style.display = 'block';
  };
</script>
</head>
<body style="margin: 0">
  <form id="Form1" runat="server">
    <asp:Label ID="lbl1" runat="server" />
    <asp:LinkButton ID="btnGotoCond" runat="server" Text="条件查询" />
    <span id="export" runat="server" title="勾选的记录由表格客户端导出">导出</span>
    <asp:DataGrid ID="dbGrid1" runat="server" AutoGenerateColumns="true" AllowSorting="true" CellPadding="3" OnSortCommand="dataGridSort">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><input type="checkbox" value='<%# DataBinder.Eval(Container.DataItem, "_rcId") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="_rcId" />
        <es:LinkButtonColumn CommandName="Select" />
        <asp:HyperLinkColumn Target="_blank" DataNavigateUrlFormatString="ProcStateTree.aspx?wiId={0}" />
        <es:LinkButtonColumn CommandName="open" />
        <es:LinkButtonColumn CommandName="redo" />
        <es:LinkButtonColumn CommandName="undo" />
        <es:LinkButtonColumn CommandName="update" />
        <es:LinkButtonColumn CommandName="Delete" />
      </Columns>
    </asp:DataGrid>
    <div class="pager">
      共 <asp:Label ID="lblRecordNum" runat="server" /> 条
      <asp:LinkButton ID="btnFirst" runat="server" Text="首页" OnCommand="PageChange" CommandArgument="first" /><asp:Label ID="lblFirst" runat="server" Text="首页" />
      <asp:LinkButton ID="btnPre" runat="server" Text="上一页" OnCommand="PageChange" CommandArgument="pre" /><asp:Label ID="lblPre" runat="server" Text="上一页" />
      <asp:LinkButton ID="btnNext" runat="server" Text="下一页" OnCommand="PageChange" CommandArgument="next" /><asp:Label ID="lblNext" runat="server" Text="下一页" />
      <asp:LinkButton ID="btnLast" runat="server" Text="末页" OnCommand="PageChange" CommandArgument="last" /><asp:Label ID="lblLast" runat="server" Text="末页" />
      第 <asp:Label ID="lblCurPage" runat="server" /> / <asp:Label ID="lblPageNum" runat="server" /> 页
      <asp:TextBox ID="txtCurPage" runat="server" Columns="3" /><asp:Button ID="btnGo" runat="server" Text="转到" />
    </div>
    <asp:Panel ID="panelMain" runat="server" />
    <div id="rowMenu" style="display: none; position: absolute; background: #fff; border: 1px solid #666; padding: 4px 8px"></div>
  </form>
</body>
</html>
