<%@ Page AutoEventWireup="false" Inherits="ESWeb10.DefinedUrlList" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>自定义链接</title>
  <link rel="stylesheet" href="../css/site.css" />
</head>
<body>
  <form id="Form1" runat="server">
    <a href="DefinedUrl.aspx?sType=AddRs">增加链接</a>
    <asp:DataGrid ID="grd" runat="server" AutoGenerateColumns="false" CellPadding="3" AllowPaging="true" AllowSorting="true"
        OnPageIndexChanged="PageChange" OnSortCommand="dataGridSort">
      <PagerStyle PrevPageText="上一页" NextPageText="下一页" />
      <Columns>
        <asp:BoundColumn DataField="name" HeaderText="链接名称" SortExpression="name" />
        <asp:BoundColumn DataField="url" HeaderText="地址" SortExpression="url" />
        <asp:BoundColumn DataField="className" HeaderText="类别" SortExpression="className" />
        <asp:BoundColumn DataField="isView" HeaderText="显示" SortExpression="isView" />
        <asp:HyperLinkColumn Text="修改" DataNavigateUrlField="editUrl" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
