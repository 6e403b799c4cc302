<%@ Page AutoEventWireup="false" Inherits="ESWeb10.newCaseByXl" %>
<form id="Form1" runat="server"></form>
