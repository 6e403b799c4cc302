<%@ Page AutoEventWireup="false" Inherits="ESWeb10.ProcStateTree1" %>
