<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysTmpSet" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>模板设置</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    // A class picked in the tree: its templates in the frame.
    function showClass(node) {
      document.getElementById('frmGrd').src = '../sys/sysShowTmpList.aspx?n=' + encodeURIComponent(node.getAttribute('data-id'));
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table style="width:100%"><tr>
      <td style="vertical-align:top; width:200px"><ie:TreeView ID="tvTreeView" runat="server" onselectedindexchange="showClass(node)" /></td>
      <td style="vertical-align:top"><iframe id="frmGrd" runat="server" style="width:100%; height:560px; border:0"></iframe></td>
    </tr></table>
  </form>
</body>
</html>
