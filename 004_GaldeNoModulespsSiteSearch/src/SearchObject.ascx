<%@ Control Language="VB" AutoEventWireup="false" Inherits="GaldeNo.Modules.psSiteSearch.SearchObject" %>
<div id="psSearchCtl" runat="server" class="psSearchCtl"><asp:TextBox ID="txtSearchSkin" runat="server" CssClass="psSearchInput" /><asp:ImageButton ID="cmdSearch" runat="server" AlternateText="Search" CausesValidation="false" /></div>
