<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Scratch" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" /><title>选择</title><link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    // The picker: a click on a node (a leaf only, when leafOnly) puts its text in TextBox1; with
    // multiSel the ticked nodes are taken. OK hands "keys|texts" back to the opener.
    var tree = {};
    function initTree(leafOnly, multiSel, fillStyle, popupMode, maxSel, rtfId) {
      tree = { leafOnly: leafOnly, multiSel: multiSel, fillStyle: fillStyle, popupMode: popupMode, maxSel: maxSel, rtfId: rtfId, key: '' };
      var links = document.querySelectorAll('#tvTreeView a[data-id]');
      for (var i = 0; i < links.length; i++) links[i].onclick = function () { pick(this); return false; };
    }
    function isLeaf(a) { return a.parentNode.getElementsByTagName('ul').length == 0; }
    function pick(a) {
      if (tree.multiSel || (tree.leafOnly && !isLeaf(a))) return;
      tree.key = a.getAttribute('data-id');
      document.getElementById('TextBox1').value = a.textContent;
    }
    function doOk() {
      var keys = [], texts = [];
      if (tree.multiSel) {
        var boxes = document.querySelectorAll('#tvTreeView input[type=checkbox]');
        for (var i = 0; i < boxes.length; i++)
          if (boxes[i].checked) { keys.push(boxes[i].parentNode.getElementsByTagName('a')[0].getAttribute('data-id')); texts.push(boxes[i].parentNode.getElementsByTagName('a')[0].textContent); }
        if (tree.maxSel > 0 && keys.length > tree.maxSel) { alert('最多选择 ' + tree.maxSel + ' 项。'); return false; }
      } else { keys.push(tree.key); texts.push(document.getElementById('TextBox1').value); }
      window.returnValue = keys.join(',') + '|' + texts.join(',');
      if (window.opener && window.opener.setTreeValue) window.opener.setTreeValue(tree.rtfId, window.returnValue);
      window.close();
      return false;
    }
    function doCancel() { window.returnValue = null; window.close(); }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <ie:TreeView ID="tvTreeView" runat="server" CssClass="tree" />
    <p><asp:TextBox ID="TextBox1" runat="server" /> <asp:Button ID="btnOK" runat="server" OnClientClick="return doOk();" UseSubmitBehavior="false" />
      <input type="button" value="取消" onclick="doCancel()" /></p>
    <input type="hidden" id="txtOldValue" runat="server" />
  </form>
</body>
</html>
