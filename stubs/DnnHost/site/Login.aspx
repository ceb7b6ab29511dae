<%@ Page Language="C#" AutoEventWireup="false" Inherits="DnnHost.LoginPage" %>
<%-- Stand-in for the DNN host's sign-in page (code: ../Pages.cs). --%>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Login</title>
</head>
<body>
    <form id="Form" runat="server">
        <p>User name: <asp:TextBox ID="txtUsername" runat="server" /></p>
        <p>Password: <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></p>
        <p><asp:Button ID="cmdLogin" runat="server" Text="Login" OnClick="cmdLogin_Click" /> <asp:Label ID="lblMessage" runat="server" /></p>
    </form>
</body>
</html>
