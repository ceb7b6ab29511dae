<%@ Control Language="C#" Inherits="DotNetNuke.UI.UserControls.ModuleAuditControl" %>
<%-- Stand-in for DNN's ModuleAuditControl control (its code is in stubs/DotNetNuke). --%>
