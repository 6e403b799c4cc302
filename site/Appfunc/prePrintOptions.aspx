<%@ Page AutoEventWireup="false" Inherits="ESWeb10.prePrintOptions" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>打印选项</title><link rel="stylesheet" href="../css/site.css" />
<script type="text/javascript">
  // The options go to the opener's ES.print as "copies,range,target|orientation": target 1 the current
  // sheet, 0 the whole book; orientation 0 portrait, 1 landscape (preset from the sheet's print settings).
  function value(name) { return document.querySelector('input[name=' + name + ']:checked').value; }
  function doPrint() {
    var o = window.opener;
    if (o && o.ES) o.ES.print('1,0,' + value('target') + '|' + value('orient'));
    window.close();
  }
  window.onload = function () {
    var o = window.opener, p = o && o.printing && o.printing[parseInt(o.document.getElementById('txtCurSheet').value, 10) + 1];
    if (p && p.portrait === false) document.querySelector('input[name=orient][value="1"]').checked = true;
  };
</script>
</head>
<body>
  <form id="Form1" runat="server">
    <p><label><input type="radio" name="orient" value="0" checked="checked" /> 纵向</label>
       <label><input type="radio" name="orient" value="1" /> 横向</label></p>
    <p><label><input type="radio" name="target" value="1" checked="checked" /> 当前工作表</label>
       <label><input type="radio" name="target" value="0" /> 整个表单</label></p>
    <p><input type="button" value="打印" onclick="doPrint()" />
       <input type="button" value="取消" onclick="window.close()" /></p>
  </form>
</body>
</html>
