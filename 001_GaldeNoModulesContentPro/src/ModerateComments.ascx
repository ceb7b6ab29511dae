<%@ Control Language="C#" AutoEventWireup="true" Inherits="GaldeNo.Modules.ContentPro.ModerateComments" %>
<asp:HiddenField ID="H_FSet" runat="server" />
<asp:HiddenField ID="H_ID" runat="server" />
<div id="pnlStepOne" runat="server">
    <h2><asp:Label ID="ModerateCommentslbl" runat="server" /></h2>
    <div>
        <asp:Label ID="FieldSetCommentslbl" runat="server" Text="Content set" />
        <asp:DropDownList ID="DDFieldSetComments" runat="server" AutoPostBack="true" OnSelectedIndexChanged="DDFieldSetComments_SelectedIndexChanged" />
    </div>
    <div>
        <asp:Label ID="TitleCommentslbl" runat="server" Text="Search in" />
        <asp:DropDownList ID="DDTitleComments" runat="server">
            <asp:ListItem Value="0">Title</asp:ListItem>
            <asp:ListItem Value="1">Comment</asp:ListItem>
            <asp:ListItem Value="2">Author</asp:ListItem>
        </asp:DropDownList>
        <asp:TextBox ID="Commentstxt" runat="server" />
        <asp:Button ID="BSearchComment" runat="server" CausesValidation="false" OnClick="BSearchComment_Click" />
    </div>
    <asp:GridView ID="DGModerateComment" runat="server" AutoGenerateColumns="false" DataKeyNames="CommentID" AllowPaging="true"
        OnRowCommand="DataGrid1_ItemCommand" OnRowEditing="Grid_DesignCommand" OnRowDeleting="Grid_DeleteCommand"
        OnPageIndexChanging="DataGrid1_PageIndexChanged">
        <Columns>
            <asp:BoundField DataField="Title" HeaderText="Title" ReadOnly="true" />
            <asp:BoundField DataField="Author" HeaderText="Author" ReadOnly="true" />
            <asp:BoundField DataField="Comment" HeaderText="Comment" ReadOnly="true" />
            <asp:BoundField DataField="CreatedOnDate" HeaderText="Date" ReadOnly="true" />
            <asp:TemplateField HeaderText="Approved">
                <ItemTemplate>
                    <asp:CheckBox ID="CheckBox1" runat="server" AutoPostBack="true" Text='<%# Eval("CommentID") %>'
                        Checked='<%# Eval("Approved") %>' OnCheckedChanged="CheckBox1_CheckedChanged" />
                </ItemTemplate>
            </asp:TemplateField>
            <asp:ButtonField CommandName="Edit" Text="Edit" CausesValidation="false" />
            <asp:ButtonField CommandName="Delete" Text="Delete" CausesValidation="false" />
        </Columns>
    </asp:GridView>
    <asp:LinkButton ID="btnExit" runat="server" Text="Exit" CausesValidation="false" OnClick="btnExit_Click" />
</div>
<div id="pnlStepEdit" runat="server">
    <h2><asp:Label ID="EditModerateCommentslbl" runat="server" /></h2>
    <asp:Label ID="Editlbl" runat="server" />
    <div><textarea id="CommentArea" runat="server" rows="5" cols="60"></textarea></div>
    <div><asp:Label ID="EmailEdit" runat="server" /><asp:Label ID="EmailEditlbl" runat="server" /></div>
    <div><asp:Label ID="WebsiteEdit" runat="server" /><asp:Label ID="WebsiteEditlbl" runat="server" /></div>
    <div><asp:Label ID="IPEdit" runat="server" /><asp:Label ID="IPEditlbl" runat="server" /></div>
    <asp:LinkButton ID="BEdit" runat="server" Text="Save" CausesValidation="false" OnClick="BEdit_Click" />
    <asp:LinkButton ID="BREdit" runat="server" Text="Cancel" CausesValidation="false" OnClick="BREdit_Click" />
</div>
