<%@ Control Language="C#" AutoEventWireup="true" Inherits="galdeno.Modules.ContentPro.ImportData" %>
<h2><asp:Label ID="ImportDatalbl" runat="server" /></h2>
<div>
    <asp:Label ID="Sourcelbl" runat="server" AssociatedControlID="DDSource" />
    <asp:DropDownList ID="DDSource" runat="server">
        <asp:ListItem Value="DNNArticle">DNNArticle</asp:ListItem>
        <asp:ListItem Value="Ventrian">Ventrian News Articles</asp:ListItem>
        <asp:ListItem Value="LiveBlog">LiveBlog</asp:ListItem>
        <asp:ListItem Value="SunBlog">SunBlog</asp:ListItem>
        <asp:ListItem Value="CSV">CSV</asp:ListItem>
        <asp:ListItem Value="WordPress">WordPress</asp:ListItem>
    </asp:DropDownList>
</div>
<div><asp:Label ID="Modulelbl" runat="server" AssociatedControlID="TModule" /> <asp:TextBox ID="TModule" runat="server" /></div>
<div><asp:Label ID="FSetNamelbl" runat="server" AssociatedControlID="TFSetName" /> <asp:TextBox ID="TFSetName" runat="server" /></div>
<div><asp:Label ID="Filelbl" runat="server" AssociatedControlID="TFile" /> <asp:TextBox ID="TFile" runat="server" /></div>
<asp:Button ID="BImport" runat="server" OnClick="BImport_Click" />
<p><asp:Label ID="Resultlbl" runat="server" /></p>
<asp:GridView ID="GVImported" runat="server" AutoGenerateColumns="false">
    <Columns>
        <asp:BoundField DataField="FieldSetName" HeaderText="Field set" />
        <asp:BoundField DataField="Items" HeaderText="Items" />
        <asp:BoundField DataField="Categories" HeaderText="Categories and tags" />
        <asp:BoundField DataField="Comments" HeaderText="Comments" />
    </Columns>
</asp:GridView>
