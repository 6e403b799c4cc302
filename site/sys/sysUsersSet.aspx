<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysUsersSet" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>用户设置</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    // A department picked in the tree: its list in the frame.
    function showDept(node) {
      document.getElementById('frmGrd').src = '../sys/sysShowGrd.aspx?t=user&rootDeptId=' + node.getAttribute('data-id').substring(1) +
        '&rootDeptName=' + encodeURIComponent(node.innerText);
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table style="width:100%"><tr>
      <td style="vertical-align:top; width:200px"><ie:TreeView ID="tvTreeView" runat="server" onselectedindexchange="showDept(node)" /></td>
      <td style="vertical-align:top"><iframe id="frmGrd" runat="server" style="width:100%; height:560px; border:0"></iframe></td>
    </tr></table>
  </form>
</body>
</html>
