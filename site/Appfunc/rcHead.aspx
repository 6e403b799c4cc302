<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_rcHead" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title><link rel="stylesheet" href="../css/site.css" />
<script type="text/javascript">
  // 2: a new record of the template (a query form for flag Q); 4: the template's record list.
  // The server emits the call ahead of the form: it then waits for the page.
  function clkMenu(n) {
    if (document.readyState == 'loading') { document.addEventListener('DOMContentLoaded', function () { clkMenu(n); }); return; }
    var rt = encodeURIComponent(document.getElementById('hidRepRef').value), flag = document.getElementById('hidFlag').value;
    var url = n == 2 ? 'main.aspx?repref=' + rt + '&aepUrl=rcFrame.aspx&flag=' + flag + '&isReadOnly=0' : 'dataQuery.aspx';
    if (parent.frames.rcMain) parent.frames.rcMain.location.href = url; else location.href = url;
  }
</script>
</head>
<body style="margin: 8px 20px">
  <form id="form1" runat="server">
    <b><%# msRptName %></b>
    <input type="button" id="btnAdd" runat="server" value="新增" onclick="clkMenu(2)" causesvalidation="false" />
    <input type="hidden" id="hidRepRef" runat="server" />
    <input type="hidden" id="hidFlag" runat="server" />
  </form>
</body>
</html>
