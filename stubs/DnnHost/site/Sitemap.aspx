<%@ Page Language="C#" AutoEventWireup="false" Inherits="DnnHost.SitemapPage" %>
<%-- Stand-in for the DNN host's sitemap page (code: ../Sitemap.cs). --%>
