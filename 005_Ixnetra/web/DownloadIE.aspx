<%@ Page Language="C#" AutoEventWireup="false" Inherits="Ixnetra.News.NewsService.DownloadIE" %>
