<%@ Page AutoEventWireup="false" Inherits="ESWeb10.delFile" %>
