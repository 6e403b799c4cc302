<%@ Page AutoEventWireup="false" Inherits="ESWeb10.openLink" %>
<form id="Form1" runat="server"></form>
