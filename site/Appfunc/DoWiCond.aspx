<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_DoWiCond" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>已办条件</title><link rel="stylesheet" href="../css/site.css" />
<script type="text/javascript">
  // The dates can be typed only when the date condition is chosen.
  function setCond(on) {
    document.getElementById('txtStartDate').disabled = !on;
    document.getElementById('txtEndDate').disabled = !on;
  }
</script></head>
<body>
  <form id="Form1" runat="server">
    <table id="Table1" runat="server">
      <tr><td><asp:RadioButton ID="rboAll" runat="server" GroupName="cond" Text="全部" onclick="setCond(false)" /></td></tr>
      <tr><td><asp:RadioButton ID="rboCond" runat="server" GroupName="cond" Text="处理日期" onclick="setCond(true)" />
        <asp:TextBox ID="txtStartDate" runat="server" Columns="10" /><asp:Image ID="imgStart" runat="server" ImageUrl="../images/date.ico" />
        至 <asp:TextBox ID="txtEndDate" runat="server" Columns="10" /><asp:Image ID="imgEnd" runat="server" ImageUrl="../images/date.ico" /></td></tr>
      <tr><td><asp:Button ID="btnQry" runat="server" Text="查询" /></td></tr>
    </table>
  </form>
</body>
</html>
