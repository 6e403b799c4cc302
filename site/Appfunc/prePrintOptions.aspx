<%@ Page AutoEventWireup="false" Inherits="ESWeb10.prePrintOptions" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>打印选项</title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="Form1" runat="server">
    <p><label><input type="radio" name="orient" value="portrait" checked="checked" /> 纵向</label>
       <label><input type="radio" name="orient" value="landscape" /> 横向</label></p>
    <p><input type="button" value="打印" onclick="var o = window.opener; if (o && o.ES) o.ES.print(); window.close();" />
       <input type="button" value="取消" onclick="window.close()" /></p>
  </form>
</body>
</html>
