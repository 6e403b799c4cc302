<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Main_head" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title><link rel="stylesheet" href="../css/site.css" /></head>
<body class="head">
  <a href="left_begin.aspx" target="leftFrame"><%# mRm.GetString("S00009") %></a>
  <span id="pnlOwn" runat="server"><a href="left_me.aspx" target="leftFrame"><%# mRm.GetString("S00012") %></a></span>
  <span id="pnlMenuSys" runat="server"><a href="left_sys.aspx" target="leftFrame"><%# mRm.GetString("S00488") %></a></span>
  <a href="left_log.aspx" target="leftFrame"><%# mRm.GetString("S00037") %></a>
  <a href="../index.aspx" target="_top"><%# mRm.GetString("S00211") %></a>
</body>
</html>
