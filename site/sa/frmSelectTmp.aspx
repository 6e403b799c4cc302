<%@ Page AutoEventWireup="false" Inherits="ESWeb10.frmSelectTmp" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>选择模板</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function $(id) { return document.getElementById(id); }
    function list(s) { return s ? s.split(',') : []; }

    // A click on a class of the tree shows that class's templates, keeping what is ticked so far.
    function selectClass(e) {
      var a = e.target.closest('a');
      if (!a) return;
      location.href = 'frmSelectTmp.aspx?row=' + encodeURIComponent($('hidRow').value) + '&Ids=' + encodeURIComponent($('hidIds').value) +
        '&Names=' + encodeURIComponent($('txtNames').value) + '&tmpName=' + encodeURIComponent(a.textContent) + '&index=' + a.getAttribute('data-index');
    }

    // Keeps the ticked templates of the list in hidIds and txtNames (ids and names joined by ",").
    function SetTmps() {
      var tb = $('TbTmps'), ids = list($('hidIds').value), names = list($('txtNames').value);
      for (var i = 1; i < tb.rows.length; i++) {
        var r = tb.rows[i], id = r.cells[1].textContent, k = ids.indexOf(id);
        if (r.cells[0].getElementsByTagName('input')[0].checked) { if (k < 0) { ids.push(id); names.push(r.cells[3].textContent); } }
        else if (k >= 0) { ids.splice(k, 1); names.splice(k, 1); }
      }
      $('hidIds').value = ids.join(','); $('txtNames').value = names.join(',');
    }

    // Hands the choice back to the deputies page.
    function returnTmps() {
      window.opener.SetTmpsBack(parseInt($('hidRow').value || '0', 10), $('hidIds').value, $('txtNames').value);
      window.close();
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table>
      <tr>
        <td valign="top"><ie:TreeView ID="tvTreeView" runat="server" onclick="selectClass(event)" /></td>
        <td valign="top"><div id="divTmps" runat="server"></div></td>
      </tr>
      <tr>
        <td id="td_selUser" runat="server">已选模板</td>
        <td><asp:TextBox ID="txtNames" runat="server" ReadOnly="true" Width="300px" />
          <input type="button" value="确定" onclick="returnTmps()" /> <input type="button" value="取消" onclick="window.close()" /></td>
      </tr>
    </table>
    <input type="hidden" id="hidRow" runat="server" />
    <input type="hidden" id="hidIds" runat="server" />
    <input type="hidden" id="hidNames" runat="server" />
    <input type="hidden" id="hidTmpName" runat="server" />
  </form>
</body>
</html>
