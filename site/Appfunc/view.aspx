<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_view" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>查询</title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <h3><%: a_sRptName %></h3>
  <form id="Form1" runat="server">
    <asp:LinkButton ID="btnGotoCond" runat="server" Text="条件" />
    <span id="export" runat="server"><a href="exportView.aspx" target="_blank">导出</a></span>
    <asp:Label ID="lbl1" runat="server" />
    <asp:DataGrid ID="dbGrid1" runat="server" AllowSorting="true" OnSortCommand="dataGridSort" EnableViewState="false" />
    <div class="pager">
      共 <asp:Label ID="lblRecordNum" runat="server" /> 条
      <asp:LinkButton ID="btnFirst" runat="server" Text="首页" CommandArgument="first" OnCommand="PageChange" /><asp:Label ID="lblFirst" runat="server" Text="首页" />
      <asp:LinkButton ID="btnPre" runat="server" Text="上一页" CommandArgument="pre" OnCommand="PageChange" /><asp:Label ID="lblPre" runat="server" Text="上一页" />
      <asp:LinkButton ID="btnNext" runat="server" Text="下一页" CommandArgument="next" OnCommand="PageChange" /><asp:Label ID="lblNext" runat="server" Text="下一页" />
      <asp:LinkButton ID="btnLast" runat="server" Text="末页" CommandArgument="last" OnCommand="PageChange" /><asp:Label ID="lblLast" runat="server" Text="末页" />
      第 <asp:Label ID="lblCurPage" runat="server" />/<asp:Label ID="lblPageNum" runat="server" /> 页
      <asp:TextBox ID="txtCurPage" runat="server" Columns="3" /><asp:Button ID="btnGo" runat="server" Text="转到" />
    </div>
  </form>
</body>
</html>
