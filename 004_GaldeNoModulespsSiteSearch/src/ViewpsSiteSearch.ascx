<%@ Control Language="VB" AutoEventWireup="false" Inherits="GaldeNo.Modules.psSiteSearch.ViewpsSiteSearch" %>
<div class="psSiteSearch"><asp:Literal ID="litResults" runat="server" /></div>
