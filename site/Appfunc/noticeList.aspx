<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_noticeList" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>公告</title><base href="../" /><link rel="stylesheet" href="css/site.css" /></head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlNoticeList" runat="server">暂无公告。</asp:Panel>
    <asp:Panel ID="pList" runat="server" Visible="false"><asp:Label ID="lblNotice" runat="server" /></asp:Panel>
  </form>
</body>
</html>
