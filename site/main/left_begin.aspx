<%@ Page AutoEventWireup="false" Inherits="ESWeb10.main_left_begin" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title><link rel="stylesheet" href="../css/site.css" />
<script type="text/javascript">
  // Marker nodes (grpNode*) stand for the group queries of their parent node; the plain tree
  // lists no groups, so they are taken out. The default form (ret, rtId, newFormFlag) opens in main.
  function startTree() {
    if (window.initTree) initTree();
    var links = document.querySelectorAll('#tvTreeView a, #tvTreeView span');
    for (var i = 0; i < links.length; i++)
      if (/^grpNode\d?$/.test(links[i].textContent)) links[i].parentNode.parentNode.removeChild(links[i].parentNode);
    if (window.ret) parent.main.location.href = '../Appfunc/rcFrame.aspx?repref=' + encodeURIComponent(rtId) + '&flag=' + newFormFlag;
  }
</script>
</head>
<body onload="startTree()">
  <form id="Form1" runat="server">
    <ie:TreeView ID="tvTreeView" runat="server" CssClass="tree" />
  </form>
</body>
</html>
