<%@ Page AutoEventWireup="false" Inherits="ESWeb10.getImgCode" %>
<form id="Form1" runat="server"></form>
