<%@ Control Language="C#" Inherits="DotNetNuke.Web.UI.WebControls.DnnFilePickerUploader" %>
<%-- Stand-in for DNN's filepickeruploader control (its code is in stubs/DotNetNuke). --%>
