<%@ Page AutoEventWireup="false" Inherits="ESWeb10.externalLink_preMain" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title>
<script type="text/javascript">
  // Signs in through requesturl/customlogin.aspx with the values the server put in the hidden
  // fields, then opens what op asks for.
  function GetparmsLogin() {
    function v(id) { return document.getElementById(id).value; }
    var op = v('hidOP');
    var body = 'uLogin=' + encodeURIComponent(v('hidUserLogin')) + '&uPwd=' + encodeURIComponent(v('hidPwd')) +
      '&uVerify=' + encodeURIComponent(v('hidVerify')) + '&uDB=' + encodeURIComponent(v('hidDB')) + '&uOp=' + encodeURIComponent(op);
    var x = new XMLHttpRequest();
    x.open('POST', '../requesturl/customlogin.aspx', false);
    x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    x.setRequestHeader('xh-id', String(new Date().getTime()));
    x.send(body);
    // customlogin answers with the quotes escaped, as for a string literal.
    var r = JSON.parse(JSON.parse('"' + x.responseText + '"'));
    if (!r.isOk) { alert(r.errMsg); return; }
    var q = '?op=' + op + '&repref=' + encodeURIComponent(v('hidrtid')) + '&rcId=' + encodeURIComponent(v('hidrcid')) + '&wiId=' + encodeURIComponent(v('hidwiid'));
    if (op === 'login') window.location.href = '../main/frameset.aspx';
    else if (op === 'dowilist') window.location.href = '../main/todolist.aspx';
    else window.location.href = '../main/Framemain.aspx' + q;
  }
</script>
</head>
<body>
  <form id="Form1" runat="server">
    <input type="hidden" id="hidUserLogin" runat="server" />
    <input type="hidden" id="hidPwd" runat="server" />
    <input type="hidden" id="hidVerify" runat="server" />
    <input type="hidden" id="hidDB" runat="server" />
    <input type="hidden" id="hidOP" runat="server" />
    <input type="hidden" id="hidwiid" runat="server" />
    <input type="hidden" id="hidrcid" runat="server" />
    <input type="hidden" id="hidrtid" runat="server" />
    <input type="hidden" id="hidrepName" runat="server" />
    <input type="hidden" id="hidrepId" runat="server" />
  </form>
</body>
</html>
