<%@ Application Inherits="NewsAdmin.Global" %>
