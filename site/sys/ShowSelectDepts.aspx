<%@ Page AutoEventWireup="false" Inherits="ESWeb10.ShowSelectDepts" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>选择部门</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function $(id) { return document.getElementById(id); }
    // The ticked rows into hidIds and hidDepts.
    function GetDeptNames() {
      var ids = [], names = [], t = $('grdDepts');
      for (var i = 1; t && i < t.rows.length; i++) {
        var c = t.rows[i].cells[0].getElementsByTagName('input')[0];
        if (c && c.checked) { ids.push(t.rows[i].cells[1].innerText.trim()); names.push(t.rows[i].cells[2].innerText.trim()); }
      }
      $('hidIds').value = ids.join(',');
      $('hidDepts').value = names.join(',');
    }
    function SetDeptNames(ids) {
      $('hidIds').value = ids;
      GetDeptNames();
    }
    function doOk() {
      GetDeptNames();
      window.opener.SetSelectDepts($('hidIds').value, $('hidDepts').value, $('hidRow').value);
      window.close();
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:DataGrid ID="grdDepts" runat="server" />
    <input type="button" value="确定" onclick="doOk()" /> <input type="button" value="取消" onclick="window.close()" />
    <input type="hidden" id="hidIds" runat="server" />
    <input type="hidden" id="hidDepts" runat="server" />
    <input type="hidden" id="hidRow" runat="server" />
  </form>
</body>
</html>
