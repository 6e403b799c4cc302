<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_haveDone" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>已办工作</title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="form1" runat="server">
    <p><a href="DoWiCond.aspx">查询条件</a></p>
    <asp:DataGrid ID="dbGrid1" runat="server" AutoGenerateColumns="true" CellPadding="3">
      <Columns>
        <asp:HyperLinkColumn Text="打开" DataNavigateUrlField="_url" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
