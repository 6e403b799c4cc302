<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Export" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" /><title>导出</title><link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    // Asks for the template's workbook file (the folder is remembered) and opens it.
    function doExport() {
      var msg = document.getElementById('message');
      var x = new XMLHttpRequest();
      x.open('POST', '../requesturl/getExportUrl.aspx', true);
      x.setRequestHeader('xh-id', '1');
      x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
      x.onload = function () {
        var r; try { r = JSON.parse(x.responseText); } catch (e) { r = { isOk: false, errMsg: x.responseText }; }
        if (r.isOk) { msg.innerText = r.sFileName; window.location.href = r.sRturl; } else msg.innerText = r.errMsg || '导出失败。';
      };
      x.send('sTid=' + encodeURIComponent(document.getElementById('hidRtId').value) + '&sPath=' + encodeURIComponent(document.getElementById('txtPath').value));
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table>
      <tr><td>保存到：<input type="text" id="txtPath" runat="server" /></td></tr>
      <tr><td><asp:CheckBox ID="chkName" runat="server" /> <asp:CheckBox ID="chkDate" runat="server" /> <asp:CheckBox ID="chkFiller" runat="server" />
        <asp:CheckBox ID="chkNo" runat="server" /> <asp:CheckBox ID="chkProtect" runat="server" /></td></tr>
      <tr><td id="message" runat="server"></td></tr>
      <tr><td><input type="button" id="tdOk" runat="server" value="导出" onclick="doExport()" causesvalidation="false" />
        <input type="button" value="关闭" onclick="window.close()" /></td></tr>
    </table>
    <input type="hidden" id="hidRtId" runat="server" />
  </form>
</body>
</html>
