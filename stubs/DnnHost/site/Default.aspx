<%@ Page Language="C#" AutoEventWireup="false" Inherits="DnnHost.DefaultPage" %>
<%@ Register TagPrefix="host" Namespace="DnnHost" Assembly="DnnHost" %>
<%-- Stand-in for the DNN host's page (code: ../Pages.cs): the modules on a tab, or one module's control by key. --%>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Home</title>
</head>
<body>
    <form id="Form" runat="server">
        <div id="dnnHeader">
            <host:TabMenu runat="server" />
            <asp:HyperLink ID="loginLink" runat="server" />
            <%-- The skin object SearchObject (psSiteSearch), loaded by ../Pages.cs. --%>
            <asp:PlaceHolder ID="dnnSEARCH" runat="server" />
        </div>
        <asp:PlaceHolder ID="ContentPane" runat="server" />
    </form>
</body>
</html>
