<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysSelectDepts" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>选择部门</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    // The ticked departments go back to the page that opened the picker.
    function doOk() {
      var ids = [], names = [], boxes = document.getElementById('tvTreeView').getElementsByTagName('input');
      for (var i = 0; i < boxes.length; i++) {
        if (boxes[i].type != 'checkbox' || !boxes[i].checked) continue;
        var a = boxes[i].parentNode.getElementsByTagName('a')[0];
        ids.push(a.getAttribute('data-id').substring(1));
        names.push(a.innerText);
      }
      if (document.getElementById('hidnoMulti').value == '1' && ids.length > 1) { alert('只能选择一个部门。'); return; }
      window.opener.SetSelectDepts(ids.join(','), names.join(','));
      window.close();
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <ie:TreeView ID="tvTreeView" runat="server" />
    <input type="button" value="确定" onclick="doOk()" /> <input type="button" value="取消" onclick="window.close()" />
    <input type="hidden" id="hidnoMulti" runat="server" />
  </form>
</body>
</html>
