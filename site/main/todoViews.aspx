<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Main_todoViews" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title><%# mRm.GetString("S00009") %></title><link rel="stylesheet" href="../css/site.css" />
<script type="text/javascript">
  // The checked items are filled in together on the batch page, shown over the list.
  function BatchDowiClick(url) {
    var f = document.getElementById('batchFrame');
    f.src = url;
    f.style.display = 'block';
  }
  // Called by the batch page when it closes; the list is read again after a batch was done.
  function ReturnDeptsSet(done) {
    document.getElementById('batchFrame').style.display = 'none';
    if (done) window.location.replace(window.location.href);
  }
</script>
</head>
<body>
  <form id="form1" runat="server">
    <input type="hidden" id="fresh" runat="server" />
    <p>
      <asp:LinkButton ID="btnGotoCond" runat="server"><%# mRm.GetString("S00705") %></asp:LinkButton>
      <asp:LinkButton ID="btnBatchDowi" runat="server">批量处理</asp:LinkButton>
    </p>
    <asp:DataGrid ID="dbGrid1" runat="server" AutoGenerateColumns="true" AllowSorting="true" CellPadding="3" OnSortCommand="dataGridSort">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><input type="checkbox" id="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:ButtonColumn CommandName="Select" />
        <asp:ButtonColumn CommandName="dowi" />
        <asp:HyperLinkColumn DataNavigateUrlFormatString="../Appfunc/ProcStateTree.aspx?wiId={0}" Target="_blank" />
        <asp:ButtonColumn CommandName="open" />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="panelMain" runat="server" />
    <p class="pager">
      共 <asp:Label ID="lblRecordNum" runat="server" /> 条
      <asp:LinkButton ID="btnFirst" runat="server" CommandArgument="first" OnCommand="PageChange">首页</asp:LinkButton><asp:Label ID="lblFirst" runat="server">首页</asp:Label>
      <asp:LinkButton ID="btnPre" runat="server" CommandArgument="pre" OnCommand="PageChange">上一页</asp:LinkButton><asp:Label ID="lblPre" runat="server">上一页</asp:Label>
      <asp:LinkButton ID="btnNext" runat="server" CommandArgument="next" OnCommand="PageChange">下一页</asp:LinkButton><asp:Label ID="lblNext" runat="server">下一页</asp:Label>
      <asp:LinkButton ID="btnLast" runat="server" CommandArgument="last" OnCommand="PageChange">末页</asp:LinkButton><asp:Label ID="lblLast" runat="server">末页</asp:Label>
      第 <asp:Label ID="lblCurPage" runat="server" /> / <asp:Label ID="lblPageNum" runat="server" /> 页
      <asp:TextBox ID="txtCurPage" runat="server" Columns="3" /> <asp:Button ID="btnGo" runat="server" Text="转到" />
    </p>
    <iframe id="batchFrame" class="batch" style="display:none"></iframe>
  </form>
</body>
</html>
