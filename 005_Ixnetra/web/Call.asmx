<%@ WebService Language="C#" Class="Ixnetra.News.RemoteServer.Call" %>
