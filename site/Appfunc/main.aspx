<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Main1" %><!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>表单</title>
<link rel="stylesheet" href="../css/site.css" />
<link rel="stylesheet" href="../css/workbook.css" />
<script type="text/javascript" src="../js/workbook.js"></script>
</head><form id="Form1" runat="server">
  <div id="bookToolbar">
    <button type="button" id="tbtn_save" onclick="ES.save('')">保存</button>
    <button type="button" id="tbtn_saveTemp" onclick="ES.save('btnSaveTempWi')">暂存</button>
    <button type="button" id="tbtn_untread" onclick="ES.save('btnUntreadWi')">退回</button>
    <button type="button" id="tbtn_print" onclick="OpenPrintOptions()">打印</button>
    <span class="rc-tools">
      <button type="button" onclick="ES.rowCol('btnInsertRow')">插入行</button>
      <button type="button" onclick="ES.rowCol('btnDelRow')">删除行</button>
      <button type="button" onclick="ES.rowCol('btnInsertCol')">插入列</button>
      <button type="button" onclick="ES.rowCol('btnDelCol')">删除列</button>
      <button type="button" onclick="ES.addRows(1)">追加行</button>
    </span>
    <span id="bookMsg"></span>
  </div>
  <div style="display:none">
    <button id="btnInsertRow" runat="server" causesvalidation="false"></button>
    <button id="btnDelRow" runat="server" causesvalidation="false"></button>
    <button id="btnInsertCol" runat="server" causesvalidation="false"></button>
    <button id="btnDelCol" runat="server" causesvalidation="false"></button>
  </div>
  <table id="tabEditor" cellspacing="0" cellpadding="0">
    <tr id="trEditorBar" runat="server"><td><div id="divAppToolBar" runat="server"></div></td></tr>
  </table>
  <asp:Panel ID="divRules" runat="server" CssClass="rules">
    <button type="button" onclick="ES.applyRules()">执行规则</button>
    <asp:DataGrid ID="GridRules" runat="server" AutoGenerateColumns="false" ShowHeader="true">
      <Columns>
        <asp:TemplateColumn>
          <HeaderTemplate><a id="aSelect" runat="server" href="javascript:selectAll()">全选</a></HeaderTemplate>
          <ItemTemplate><input type="checkbox" id="C" runat="server" /><input type="hidden" id="hidId" runat="server" value='<%# DataBinder.Eval(Container.DataItem, "Id") %>' /></ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="Name" />
      </Columns>
    </asp:DataGrid>
  </asp:Panel>
  <asp:Panel ID="PanelTotal" runat="server" CssClass="book" />
  <table class="sheetTabs" cellspacing="0" cellpadding="0"><tr id="trSheetsPos" runat="server"><td></td></tr></table>
  <table class="sheetTabs" cellspacing="0" cellpadding="0"><tr id="trSheets" runat="server"><td></td></tr></table>
  <input type="hidden" id="txtCurSheet" runat="server" />
  <input type="hidden" id="txtCurBtn" runat="server" />
  <input type="hidden" id="hidCurR" runat="server" />
  <input type="hidden" id="hidCurC" runat="server" />
  <input type="hidden" id="hidNumIns" runat="server" value="1" />
  <input type="hidden" id="hidNumDel" runat="server" value="1" />
  <input type="hidden" id="hidInputVars" runat="server" />
  <input type="hidden" id="hidInputs" runat="server" />
  <input type="hidden" id="hidSelRules" runat="server" />
  <input type="hidden" id="hidCssFile1" runat="server" />
  <input type="hidden" id="hidCssFile" runat="server" />
  <input type="hidden" id="hidClickedBtnSave" runat="server" />
  <iframe id="saveFrame" name="saveFrame" class="saveFrame"></iframe>
</form>
</html>
