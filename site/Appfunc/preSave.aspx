<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_preSave" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>保存</title>
<link rel="stylesheet" href="../css/site.css" />
<link rel="stylesheet" href="../css/workbook.css" />
<script type="text/javascript" src="../js/workbook.js"></script>
</head>
<body class="preSave">
  <form id="Form1" runat="server">
    <asp:Panel ID="PanelGen" runat="server">
      <table>
        <tr><td>表单</td><td><asp:TextBox ID="txtRtId" runat="server" ReadOnly="true" /></td></tr>
        <tr><td>填报人</td><td><asp:TextBox ID="txtUserName" runat="server" ReadOnly="true" /></td></tr>
      </table>
    </asp:Panel>
    <asp:Panel ID="PanelTime" runat="server">
      日期 <asp:TextBox ID="txtTimeDesc" runat="server" ReadOnly="true" />
    </asp:Panel>
    <asp:Panel ID="PanelWf" runat="server">
      <asp:DataGrid ID="GridUser" runat="server" AutoGenerateColumns="false">
        <Columns>
          <asp:BoundColumn DataField="fld0" />
          <asp:TemplateColumn>
            <ItemTemplate>
              <input type="hidden" id="txtUser" runat="server" /><input type="hidden" id="txtTId" runat="server" />
              <asp:TextBox ID="txtUserName" runat="server" ReadOnly="true" />
              <input type="button" id="btnSelect" runat="server" value="选择…" />
            </ItemTemplate>
          </asp:TemplateColumn>
        </Columns>
      </asp:DataGrid>
    </asp:Panel>
    <input type="hidden" id="hidMbHasNextTask" runat="server" />
    <p>
      <input type="button" id="btnSave" runat="server" value="确定" causesvalidation="false" />
      <input type="button" value="取消" onclick="doCancel()" />
    </p>
  </form>
</body>
</html>
