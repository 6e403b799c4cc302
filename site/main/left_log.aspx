<%@ Page AutoEventWireup="false" Inherits="ESWeb10.main_left_log" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title><link rel="stylesheet" href="../css/site.css" />
<script type="text/javascript">
  // The log search: a period tab (1 today ... 5 the dates given) or a subordinate picks what the
  // main frame's log page shows; the ticked conditions go along.
  var logType = '1', logUser = '';
  function el(id) { return document.getElementById(id); }
  function search() {
    var q = '?type=' + logType + '&operator=' + logUser;
    if (el('chkRptName').checked) q += '&rtid=' + encodeURIComponent(el('cboRptName').value);
    if (el('chkDesc').checked) q += '&desc=' + encodeURIComponent(el('txtDesc').value);
    if (el('chkDate').checked) q += '&startdate=' + encodeURIComponent(el('txtStartDate').value) + '&enddate=' + encodeURIComponent(el('txtEndDate').value);
    parent.main.location.href = '../Appfunc/log.aspx' + q;
  }
  function clktd(n) {
    for (var i = 1; i <= 5; i++) el('td' + i).className = (String(i) === String(n)) ? 'on' : '';
    logType = String(n);
    search();
  }
  function clksubtd(i, userId) {
    var cells = document.querySelectorAll('#tSub td[id^=subtd]');
    for (var k = 0; k < cells.length; k++) cells[k].className = (cells[k].id === 'subtd' + i) ? 'on' : '';
    logUser = userId;
    search();
  }
  function showdiv(a, b) {
    var d = el(a);
    d.style.display = (d.style.display === 'none') ? '' : 'none';
  }
  function calendarInit(txtId, imgId) {
    el(imgId).onclick = function () {
      var v = prompt('yyyy-mm-dd', el(txtId).value);
      if (v) el(txtId).value = v;
    };
  }
</script>
</head>
<body>
  <form id="Form1" runat="server">
    <table class="tabs">
      <tr><td id="td1" onclick="clktd('1')"><%# mRm.GetString("S00030") %></td></tr>
      <tr><td id="td2" onclick="clktd('2')"><%# mRm.GetString("S00031") %></td></tr>
      <tr><td id="td3" onclick="clktd('3')"><%# mRm.GetString("S00032") %></td></tr>
      <tr><td id="td4" onclick="clktd('4')"><%# mRm.GetString("S00033") %></td></tr>
      <tr><td id="td5" onclick="clktd('5')"><%# mRm.GetString("S00034") %></td></tr>
    </table>
    <div id="divSub1">
      <p><input type="checkbox" id="chkRptName" runat="server" /> <asp:DropDownList ID="cboRptName" runat="server" /></p>
      <p><input type="checkbox" id="chkDesc" runat="server" /> <%# mRm.GetString("S00037") %> <asp:TextBox ID="txtDesc" runat="server" Columns="12" /></p>
      <p><input type="checkbox" id="chkDate" runat="server" />
        <asp:TextBox ID="txtStartDate" runat="server" Columns="10" /> <img id="CalendarStart" runat="server" alt="" /><br />
        <asp:TextBox ID="txtEndDate" runat="server" Columns="10" /> <img id="CalendarEnd" runat="server" alt="" /></p>
      <input type="button" value="<%# mRm.GetString("S00109") %>" onclick="search()" />
    </div>
    <div id="divSub2" runat="server"></div>
  </form>
</body>
</html>
