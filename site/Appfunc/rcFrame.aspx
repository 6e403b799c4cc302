<%@ Page AutoEventWireup="false" Inherits="ESWeb10.Appfunc_rcFrame" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title></head>
<frameset rows="44,*" border="0">
  <frame name="rcHead" src="rcHead.aspx" scrolling="no" />
  <frame name="rcMain" src="about:blank" />
</frameset>
</html>
