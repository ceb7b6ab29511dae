<%@ Control Language="C#" AutoEventWireup="true" Inherits="GaldeNo.Modules.ContentPro.Versions" %>
<asp:HiddenField ID="H_ID" runat="server" />
<asp:HiddenField ID="H_FSet" runat="server" />
<div id="pnlStepViewVersions" runat="server">
    <h2><asp:Label ID="VersionsHeadlbl" runat="server" /></h2>
    <div><asp:Label ID="TitleNumVersionslbl" runat="server" /><asp:Label ID="NumVersionslbl" runat="server" /></div>
    <div id="SuccessAlert" runat="server" visible="false">The version was restored.</div>
    <div id="DeleteAlert" runat="server" visible="false">The version was deleted.</div>
    <asp:GridView ID="DGVersions" runat="server" AutoGenerateColumns="false" DataKeyNames="VersionID"
        OnRowCommand="DGVersions_ItemCommand" OnRowUpdating="DGVersions_UpdatingCommand" OnRowDeleting="DGVersions_DeleteCommand"
        OnRowEditing="DGVersions_DesignCommand" OnPageIndexChanging="DGVersions_PageIndexChanged">
        <Columns>
            <asp:BoundField DataField="VersionNum" HeaderText="Version" ReadOnly="true" />
            <asp:BoundField DataField="Title" HeaderText="Title" ReadOnly="true" />
            <asp:BoundField DataField="LastModifiedDT" HeaderText="Date" ReadOnly="true" />
            <asp:ButtonField CommandName="Update" Text="Preview" CausesValidation="false" />
            <asp:ButtonField CommandName="Edit" Text="Restore" CausesValidation="false" />
            <asp:ButtonField CommandName="Delete" Text="Delete" CausesValidation="false" />
        </Columns>
    </asp:GridView>
    <asp:LinkButton ID="BRExit" runat="server" CausesValidation="false" OnClick="BRExit_Click" />
</div>
<div id="pnlStepPreview" runat="server">
    <h2><asp:Label ID="PreviewHeadlbl" runat="server" /></h2>
    <asp:PlaceHolder ID="PHPreview" runat="server" />
    <asp:LinkButton ID="BRPreview" runat="server" CausesValidation="false" OnClick="BRPreview_Click" />
</div>
