<%@ Page AutoEventWireup="false" Inherits="ESWeb10.ShowSelectRoles" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>选择角色</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function $(id) { return document.getElementById(id); }
    // Moves the chosen (or all) roles from one list to the other.
    function move(from, to, all) {
      var f = $(from), t = $(to);
      for (var i = 0; i < f.options.length; ) {
        if (all || f.options[i].selected) t.appendChild(f.options[i]); else i++;
      }
    }
    function doOk() {
      var o = $('lstSelRoles').options, ids = [], names = [];
      for (var i = 0; i < o.length; i++) { ids.push(o[i].value); names.push(o[i].text); }
      window.opener.SetSelectRoles(ids.join(','), names.join(','));
      window.close();
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table><tr>
      <td><asp:ListBox ID="lstRoles" runat="server" SelectionMode="Multiple" Rows="12" Width="160px" /></td>
      <td>
        <input type="button" id="btnRight" runat="server" value="&gt;" onclick="move('lstRoles', 'lstSelRoles', false)" /><br />
        <input type="button" id="btnAllRight" runat="server" value="&gt;&gt;" onclick="move('lstRoles', 'lstSelRoles', true)" /><br />
        <input type="button" id="btnLeft" runat="server" value="&lt;" onclick="move('lstSelRoles', 'lstRoles', false)" /><br />
        <input type="button" id="btnAllLeft" runat="server" value="&lt;&lt;" onclick="move('lstSelRoles', 'lstRoles', true)" />
      </td>
      <td><asp:ListBox ID="lstSelRoles" runat="server" SelectionMode="Multiple" Rows="12" Width="160px" /></td>
    </tr></table>
    <input type="button" value="确定" onclick="doOk()" /> <input type="button" value="取消" onclick="window.close()" />
  </form>
</body>
</html>
