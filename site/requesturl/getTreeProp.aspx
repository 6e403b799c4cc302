<%@ Page AutoEventWireup="false" Inherits="ESWeb10.getTreeProp" %>
<form id="Form1" runat="server"></form>
