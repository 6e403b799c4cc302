<%@ Page AutoEventWireup="false" Inherits="ESWeb10.ShowRt" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" /><title>下载报表模板</title><link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    // A click on a template of the tree picks it; download fetches its workbook file.
    function initTree() {
      var links = document.querySelectorAll('#tvTreeView a[data-id]');
      for (var i = 0; i < links.length; i++)
        if (links[i].getAttribute('data-id') != '') links[i].onclick = function () { pick(this); return false; };
    }
    function pick(a) {
      document.getElementById('txtTiD').value = a.getAttribute('data-id');
      document.getElementById('txtTname').value = a.textContent;
    }
    function doDownload() {
      var id = document.getElementById('txtTiD').value;
      if (id == '') { alert('请先选择模板。'); return; }
      var x = new XMLHttpRequest();
      x.open('GET', '../requesturl/getDloadRtUrl.aspx?sTid=' + encodeURIComponent(id), true);
      x.setRequestHeader('xh-id', '1');
      x.onload = function () {
        var r; try { r = JSON.parse(x.responseText); } catch (e) { r = { isOk: false, errMsg: x.responseText }; }
        if (r.isOk) window.location.href = r.sRturl; else alert(r.errMsg);
      };
      x.send();
    }
    function doCancel() { window.close(); }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <ie:TreeView ID="tvTreeView" runat="server" CssClass="tree" />
    <p>模板：<asp:TextBox ID="txtTname" runat="server" ReadOnly="true" /> <asp:TextBox ID="txtTiD" runat="server" style="display:none" />
      <input type="button" value="下载" onclick="doDownload()" /> <input type="button" value="关闭" onclick="doCancel()" /></p>
  </form>
</body>
</html>
