<%@ Control Language="C#" AutoEventWireup="true" Inherits="GaldeNo.Modules.psCookieCompliancy.View" %>
