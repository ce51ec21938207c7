<%@ Page Language="C#" AutoEventWireup="false" Inherits="Ixnetra.News.RemoteServer._Default" %>
