<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Main_todoBatch" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>批量处理</title><link rel="stylesheet" href="../css/site.css" />
<script type="text/javascript">
  // While the batch is being saved the page is covered; the server's answer takes the cover off.
  function putOnShelter() { document.getElementById('shelter').style.display = 'block'; }
  function putOffShelter() { document.getElementById('shelter').style.display = 'none'; }
</script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Table ID="tbbatch" runat="server" />
    <asp:Button ID="btnOk" runat="server" Text='<%# mRm.GetString("S00098") %>' OnClientClick="putOnShelter()" />
    <asp:Button ID="btnCancel" runat="server" Text="取消" />
    <div id="shelter" class="batch" style="display:none">…</div>
  </form>
</body>
</html>
