<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_InputVar" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" /><title>输入参数</title><link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    // Hands the typed values back to the opener ("ruleId|name|value" lines) and closes.
    function doOk() {
      var v = [], rows = document.getElementById('Grid').rows;
      for (var i = 1; i < rows.length; i++) {
        var c = rows[i].cells;
        v.push(c[0].innerText + '|' + c[2].innerText + '|' + c[4].getElementsByTagName('input')[0].value);
      }
      window.returnValue = v.join('\n');
      if (window.opener && window.opener.setInputVars) window.opener.setInputVars(window.returnValue);
      window.close();
    }
    function doCancel() { window.returnValue = null; window.close(); }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:DataGrid ID="Grid" runat="server" AutoGenerateColumns="false">
      <Columns>
        <asp:BoundColumn DataField="Id" HeaderText="规则" />
        <asp:BoundColumn DataField="RuleName" HeaderText="规则名称" />
        <asp:BoundColumn DataField="Name" HeaderText="参数" />
        <asp:BoundColumn DataField="dataType" HeaderText="类型" />
        <asp:TemplateColumn HeaderText="值"><ItemTemplate><input type="text" value="<%# Eval("val") %>" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <input type="hidden" id="hidRecordCount" runat="server" />
    <input type="button" value="确定" onclick="doOk()" /> <input type="button" value="取消" onclick="doCancel()" />
  </form>
</body>
</html>
