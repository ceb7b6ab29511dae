<%@ Control Language="C#" Inherits="DotNetNuke.UI.UserControls.UrlControl" %>
<%-- Stand-in for DNN's URLControl control (its code is in stubs/DotNetNuke). --%>
