<%@ Page AutoEventWireup="false" Inherits="ESWeb10.main_left_begin" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title><link rel="stylesheet" href="../css/site.css" />
<script type="text/javascript">
  // Marker nodes (grpNode*) stand for the group queries of their parent node: each is replaced by
  // the groups getTreeGrp gives (flag 0 template, 1 waiting, 2 done items, 3 view; the marker's link
  // is the template or view, the parent's link the base of the groups' links). The default form
  // (ret, rtId, newFormFlag) opens in main.
  function startTree() {
    if (window.initTree) initTree();
    var links = document.querySelectorAll('#tvTreeView a, #tvTreeView span');
    for (var i = 0; i < links.length; i++) {
      var m = /^grpNode(\d?)$/.exec(links[i].textContent);
      if (m) loadGroups(links[i].parentNode, m[1] == '' ? 0 : m[1], links[i].getAttribute('href'));
    }
    if (window.ret) parent.main.location.href = '../Appfunc/rcFrame.aspx?repref=' + encodeURIComponent(rtId) + '&flag=' + newFormFlag;
  }
  function loadGroups(li, flag, rtId) {
    var base = li.parentNode.parentNode.getElementsByTagName('a')[0].getAttribute('href');
    var x = new XMLHttpRequest();
    x.open('GET', '../requesturl/getTreeGrp.aspx?flag=' + flag + '&rtId=' + encodeURIComponent(rtId) + '&url=' + encodeURIComponent(base), true);
    x.onload = function () {
      var doc = new DOMParser().parseFromString('<r>' + x.responseText + '</r>', 'text/xml');
      var nodes = doc.getElementsByTagName('TREENODES')[0], ul = li.parentNode;
      if (nodes) for (var n = nodes.firstChild; n; n = n.nextSibling) ul.insertBefore(groupItem(n), li);
      ul.removeChild(li);
    };
    x.send();
  }
  function groupItem(n) {
    var li = document.createElement('li'), a = document.createElement('a');
    a.href = n.getAttribute('NavigateUrl'); a.target = 'main'; a.textContent = n.getAttribute('Text');
    li.appendChild(a);
    if (n.firstChild) {
      var ul = document.createElement('ul');
      for (var c = n.firstChild; c; c = c.nextSibling) ul.appendChild(groupItem(c));
      li.appendChild(ul);
    }
    return li;
  }
</script>
</head>
<body onload="startTree()">
  <form id="Form1" runat="server">
    <ie:TreeView ID="tvTreeView" runat="server" CssClass="tree" />
  </form>
</body>
</html>
