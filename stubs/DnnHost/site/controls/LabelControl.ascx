<%@ Control Language="C#" Inherits="DotNetNuke.UI.UserControls.LabelControl" %>
<%-- Stand-in for DNN's LabelControl control (its code is in stubs/DotNetNuke). --%>
