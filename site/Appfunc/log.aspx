<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_log" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>日志</title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="form1" runat="server">
    <h3><%# msLogType %></h3>
    <asp:Panel ID="panelMain" runat="server">
      <asp:DataGrid ID="dbGrid1" runat="server" AutoGenerateColumns="false" AllowSorting="true">
        <Columns>
          <asp:BoundColumn DataField="rcId" Visible="false" />
          <asp:BoundColumn DataField="wiId" Visible="false" />
          <asp:BoundColumn DataField="description" SortExpression="description" />
          <asp:BoundColumn DataField="logtime" SortExpression="logtime" DataFormatString="{0:yyyy-MM-dd HH:mm:ss}" />
          <asp:BoundColumn DataField="repName" SortExpression="repName" />
          <asp:BoundColumn DataField="operator" SortExpression="operator" />
        </Columns>
      </asp:DataGrid>
    </asp:Panel>
    <div class="pager">
      共 <asp:Label ID="lblRecordNum" runat="server" /> 条
      <asp:LinkButton ID="btnFirst" runat="server" Text="首页" CommandArgument="first" OnCommand="PageChange" /><asp:Label ID="lblFirst" runat="server" Text="首页" />
      <asp:LinkButton ID="btnPre" runat="server" Text="上一页" CommandArgument="pre" OnCommand="PageChange" /><asp:Label ID="lblPre" runat="server" Text="上一页" />
      <asp:LinkButton ID="btnNext" runat="server" Text="下一页" CommandArgument="next" OnCommand="PageChange" /><asp:Label ID="lblNext" runat="server" Text="下一页" />
      <asp:LinkButton ID="btnLast" runat="server" Text="末页" CommandArgument="last" OnCommand="PageChange" /><asp:Label ID="lblLast" runat="server" Text="末页" />
      第 <asp:Label ID="lblCurPage" runat="server" />/<asp:Label ID="lblPageNum" runat="server" /> 页
      <asp:TextBox ID="txtCurPage" runat="server" Columns="3" /><asp:Button ID="btnGo" runat="server" Text="转到" />
    </div>
    <input type="hidden" id="txtSortField" runat="server" />
  </form>
</body>
</html>
