<%@ Control Language="C#" Inherits="DotNetNuke.UI.UserControls.TextEditor" %>
<%-- Stand-in for DNN's texteditor control (its code is in stubs/DotNetNuke). --%>
