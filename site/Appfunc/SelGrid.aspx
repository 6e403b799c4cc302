<%@ Page AutoEventWireup="false" Inherits="ESWeb10.SelGrid" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>用户</title>
<link rel="stylesheet" href="../css/site.css" />
<link rel="stylesheet" href="../css/workbook.css" />
</head>
<body class="selGrid">
  <form id="Form1" runat="server">
    <asp:ListBox ID="lstUsers" runat="server" Rows="10" SelectionMode="Multiple" CssClass="pickList"
      ondblclick="for (var i = 0; i < this.options.length; i++) if (this.options[i].selected) parent.addUser(this.options[i].value, this.options[i].text);" />
    <input type="hidden" id="hiduserid" runat="server" /><input type="hidden" id="hidusername" runat="server" />
  </form>
</body>
</html>
