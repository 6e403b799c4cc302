<%@ Page AutoEventWireup="false" Inherits="ESWeb10.ShowRtClass" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>选择模板类别</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function boxes() { return document.getElementById('tvTreeView').querySelectorAll('input[type=checkbox]'); }
    function nodeId(box) { return box.parentNode.getElementsByTagName('a')[0].getAttribute('data-id'); }
    // Ticks the node of the class (node id "NO|full name").
    function setTreeNodeSingleChked(tree, root, name, checked, id) {
      var b = boxes();
      for (var i = 0; i < b.length; i++) b[i].checked = checked && nodeId(b[i]) == id + '|' + name;
    }
    // One class at a time.
    function initTree() {
      var b = boxes();
      for (var i = 0; i < b.length; i++) b[i].onclick = function () {
        var all = boxes();
        for (var j = 0; j < all.length; j++) if (all[j] != this) all[j].checked = false;
      };
    }
    function doOk() {
      var b = boxes();
      for (var i = 0; i < b.length; i++) if (b[i].checked) {
        var id = nodeId(b[i]), p = id.indexOf('|');
        window.opener.SetRtClass(id.substring(p + 1), id.substring(0, p));
      }
      window.close();
    }
    function doCancel() { window.close(); }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <ie:TreeView ID="tvTreeView" runat="server" />
    <input type="button" value="确定" onclick="doOk()" /> <input type="button" value="取消" onclick="doCancel()" />
    <asp:TextBox ID="hidRtCls" runat="server" style="display:none" />
    <input type="hidden" id="hidTmpclassId" runat="server" />
  </form>
</body>
</html>
