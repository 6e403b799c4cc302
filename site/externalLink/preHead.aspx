<%@ Page AutoEventWireup="false" Inherits="ESWeb10.preHead" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title>
<script type="text/javascript">
  // Leaves the external view: checks the user out and closes the window.
  function leave() {
    var x = new XMLHttpRequest();
    x.open('POST', '../requesturl/leave.aspx', false);
    x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    x.send('useBy=checkOut');
    window.top.close();
  }
</script>
</head>
<body>
  <form id="Form1" runat="server">
    <input type="button" value="退出" onclick="leave()" />
  </form>
</body>
</html>
