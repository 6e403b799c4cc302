<%@ Page AutoEventWireup="false" Inherits="ESWeb10.main_tail" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title><link rel="stylesheet" href="../css/site.css" /></head>
<body class="tail"><%# System.Configuration.ConfigurationManager.AppSettings["DB"] %></body>
</html>
