<%@ Application Language="C#" Inherits="NewsService.Global" %>
