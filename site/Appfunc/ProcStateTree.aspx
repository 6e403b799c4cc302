<%@ Page AutoEventWireup="false" Inherits="ESWeb10.ProcStateTree_" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>流程进度</title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="Form1" runat="server">
    <table id="tabSchedule" border="1" cellspacing="0" cellpadding="3">
      <tr><th>节点</th><th>处理人</th><th>到达</th><th>完成</th></tr>
    </table>
  </form>
<script type="text/javascript">
  // 流程进度：requesturl/procstatetree.aspx 给出的工作项，逐行列出
  (function () {
    var m = /[?&]wiId=([^&]*)/.exec(location.search), x = new XMLHttpRequest();
    if (!m) return;
    x.open('GET', '../requesturl/procstatetree.aspx?wiId=' + m[1], true);
    x.onreadystatechange = function () {
      if (x.readyState != 4 || !x.responseText) return;
      // {"schedule":[{属性},[{"wi":[{属性},[]]}, ...]]}
      var o = JSON.parse(x.responseText), wis = o.schedule[1], t = document.getElementById('tabSchedule');
      for (var i = 0; i < wis.length; i++) {
        var w = wis[i].wi[0], tr = t.insertRow(-1);
        var vals = [w.tName, w.userName, w.creDate, w.comDate];
        for (var j = 0; j < vals.length; j++) tr.insertCell(-1).textContent = vals[j] || '';
      }
    };
    x.send();
  })();
</script>
</body>
</html>
