<%@ Page AutoEventWireup="false" Inherits="ESWeb10.exportView" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" /><title>导出</title><link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    // Asks the server to write the view to a file, then offers the file for download.
    function doExport() {
      var path = document.getElementById('txtPath').value;
      var all = document.getElementById('rdoAll').checked;
      var msg = document.getElementById('message');
      if (path.replace(/\s/g, '') === '') { msg.innerHTML = '请输入保存路径。'; return; }
      var x = new XMLHttpRequest();
      x.open('GET', '../requesturl/getexportviewurl.aspx?sPath=' + encodeURIComponent(path) + '&exportAll=' + all, false);
      x.setRequestHeader('xh-id', '1');
      x.send(null);
      var r = JSON.parse(x.responseText);
      if (r.isOk) msg.innerHTML = '<a href="' + r.sRturl + '" download="' + (document.getElementById('txtFileName').value || r.sFileName) + '">' + r.sFileName + '</a>';
      else msg.innerHTML = r.errMsg;
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table>
      <tr><td><asp:RadioButton ID="rdoTxt" runat="server" GroupName="fmt" Text="文本文件" Checked="true" /></td></tr>
      <tr><td><asp:RadioButton ID="rdoCurrentPage" runat="server" GroupName="rng" Text="当前页" Checked="true" />
        <asp:RadioButton ID="rdoAll" runat="server" GroupName="rng" Text="全部" /></td></tr>
      <tr><td>保存路径 <input type="text" id="txtPath" runat="server" /></td></tr>
      <tr><td>文件名 <input type="text" id="txtFileName" runat="server" /></td></tr>
      <tr><td><input type="button" id="tdOk" runat="server" value="确定" onclick="doExport()" /></td></tr>
      <tr><td id="message" runat="server"></td></tr>
    </table>
  </form>
</body>
</html>
