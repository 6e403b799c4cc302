<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Main_todoBatch" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>批量处理</title><link rel="stylesheet" href="../css/site.css" />
<script type="text/javascript">
  // Shown while the batch is sent; taken off when the server has answered.
  function putOn() { document.getElementById('shelter').style.display = 'block'; }
  function putOffShelter() { document.getElementById('shelter').style.display = 'none'; }
</script>
</head>
<body>
  <div id="shelter" style="display:none">处理中…</div>
  <form id="form1" runat="server" onsubmit="putOn()">
    <p>勾选要填写的字段，填入的值写入每一条选中的工作。</p>
    <asp:Table ID="tbbatch" runat="server" />
    <asp:Button ID="btnOk" runat="server" Text="确定" />
    <asp:Button ID="btnCancel" runat="server" Text="取消" />
  </form>
</body>
</html>
