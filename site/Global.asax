<%@ Application Inherits="ESWeb10.Global" %>
