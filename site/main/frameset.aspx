<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Main_FrameSet" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title><%# a %></title></head>
<frameset rows="40,*,24" frameborder="0">
  <frame name="head" src="head.aspx" scrolling="no" />
  <frameset cols="220,*">
    <frame name="leftFrame" src="left_begin.aspx" />
    <frame name="main" src="todolist.aspx" />
  </frameset>
  <frame name="tail" src="tail.aspx" scrolling="no" />
</frameset>
</html>
