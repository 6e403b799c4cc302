<%@ Page AutoEventWireup="false" Inherits="ESWeb10.RequestUrl_getRows1" %>
