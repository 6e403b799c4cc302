<%@ Page AutoEventWireup="false" Inherits="ESWeb10.selUser1" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>选择处理人</title>
<link rel="stylesheet" href="../css/site.css" />
<link rel="stylesheet" href="../css/workbook.css" />
<script type="text/javascript" src="../js/workbook.js"></script>
</head>
<body class="selUser">
  <form id="Form1" runat="server">
    <asp:Label ID="Label1" runat="server">按</asp:Label>
    <asp:DropDownList ID="cboDR" runat="server" AutoPostBack="true" />
    <asp:DropDownList ID="cboDept" runat="server" AutoPostBack="true" />
    <table>
      <tr>
        <td class="pickTree"><ie:TreeView ID="tvTreeView" runat="server" /></td>
        <td><iframe id="igrid" runat="server" name="igrid" class="pickGrid"></iframe></td>
        <td><asp:ListBox ID="lstSelUsers" runat="server" Rows="10" SelectionMode="Multiple" CssClass="pickList" /></td>
      </tr>
    </table>
    <input type="hidden" id="hidselUser" runat="server" /><input type="hidden" id="hidselIds" runat="server" />
    <input type="hidden" id="hidUsers" runat="server" /><input type="hidden" id="hidIds" runat="server" />
    <input type="hidden" id="hidDepts" runat="server" /><input type="hidden" id="hidRoles" runat="server" />
    <input type="hidden" id="hidExceptCom" runat="server" /><input type="hidden" id="hidrtId" runat="server" />
    <input type="hidden" id="hidAssignedUsers" runat="server" />
    <p><asp:Button ID="btnOK" runat="server" Text="确定" OnClientClick="return pickOk();" /></p>
  </form>
<script type="text/javascript">
  ES.pick.init();
</script>
</body>
</html>
