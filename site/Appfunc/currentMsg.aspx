<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_currentMsg" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" /><title>消息</title>
  <script type="text/javascript">
    // Shows the new messages in a small box at the bottom right of the window.
    function popmsg(title, html) {
      var show = function () {
        var d = document.createElement('div');
        d.id = 'popMsg';
        d.style.cssText = 'position:fixed;right:8px;bottom:8px;width:260px;border:1px solid #666;background:#ffffe1;padding:6px;';
        d.innerHTML = '<b></b><div></div><a href="#" onclick="this.parentNode.style.display=\'none\';return false;">关闭</a>';
        d.firstChild.textContent = title;
        d.childNodes[1].innerHTML = html;
        document.body.appendChild(d);
      };
      if (document.body) show(); else window.onload = show;
    }
  </script>
</head>
<body>
  <form id="form1" runat="server"></form>
</body>
</html>
