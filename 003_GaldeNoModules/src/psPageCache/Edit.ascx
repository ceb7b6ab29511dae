<%@ Control Language="C#" AutoEventWireup="true" Inherits="GaldeNo.Modules.psPageCache.Edit" %>
