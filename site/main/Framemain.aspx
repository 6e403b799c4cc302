<%@ Page AutoEventWireup="false" Inherits="ESWeb10.main_Framemain" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>表单</title></head>
<frameset rows="40,*" frameborder="0">
  <frame name="head" src="../externalLink/preHead.aspx" scrolling="no" />
  <frame name="main" src="../Appfunc/main.aspx<%# sUrl %>" />
</frameset>
</html>
