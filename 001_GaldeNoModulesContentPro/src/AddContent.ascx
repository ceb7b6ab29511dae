<%@ Control Language="C#" AutoEventWireup="true" Inherits="galdeno.Modules.ContentPro.AddContent" %>
<asp:HiddenField ID="hdnType" runat="server" />
<asp:HiddenField ID="H_FSet" runat="server" />
<asp:HiddenField ID="H_ModuleID" runat="server" />
<asp:HiddenField ID="hdnSortOrder" runat="server" />
<asp:HiddenField ID="ContentId" runat="server" />
<asp:HiddenField ID="DateCreated" runat="server" />
<asp:HiddenField ID="CreatedBy" runat="server" />
<asp:HiddenField ID="AddEdit" runat="server" />
<asp:HiddenField ID="DateTimeFormat" runat="server" />
<div id="pnlStepOne" runat="server">
    <h2><asp:Label ID="AddArtHeadlbl" runat="server" /></h2>
    <div id="CategoriesListCon" runat="server">
        <asp:Label ID="Catlbl" runat="server" />
        <asp:TreeView ID="TreeView1" runat="server" OnSelectedNodeChanged="TreeView1_SelectedNodeChanged" />
    </div>
    <div id="SocialDiv" runat="server">
        <asp:Label ID="SocialGlbl" runat="server" />
        <asp:TreeView ID="TreeSocialRoles" runat="server" OnSelectedNodeChanged="TreeSocialRoles_SelectedNodeChanged" />
    </div>
    <div>
        <asp:Label ID="Titlelbl" runat="server" />
        <asp:TextBox ID="Titletxt" runat="server" />
        <asp:RequiredFieldValidator ID="reqTitle" runat="server" ControlToValidate="Titletxt" ValidationGroup="psForm" Display="Dynamic" ErrorMessage="Please enter a title." />
    </div>
    <div>
        <asp:Label ID="startdtlbl" runat="server" />
        <asp:TextBox ID="txtDateStart" runat="server" CssClass="txtDate" />
    </div>
    <div>
        <asp:Label ID="enddtlbl" runat="server" />
        <asp:TextBox ID="txtDateEnd" runat="server" CssClass="txtDate" />
    </div>
    <asp:PlaceHolder ID="PHArticle" runat="server" />
    <div id="ActiveDiv" runat="server">
        <input type="checkbox" id="CActiveAdd" runat="server" />
        <asp:Literal ID="CActiveLabel" runat="server" />
    </div>
    <div>
        <asp:Label ID="urllbl" runat="server" />
        <asp:TextBox ID="txtUrlName" runat="server" />
    </div>
    <div>
        <asp:Label ID="taglbl" runat="server" />
        <asp:ListBox ID="DDtags" runat="server" SelectionMode="Multiple" EnableViewState="false" />
    </div>
    <div>
        <asp:Label ID="lblMetadataTitle" runat="server" />
        <asp:TextBox ID="txtMetadataTitle" runat="server" />
    </div>
    <div>
        <asp:Label ID="lblMetadataDescription" runat="server" />
        <asp:TextBox ID="txtMetadataDescription" runat="server" TextMode="MultiLine" />
    </div>
    <div>
        <asp:Label ID="lblMetadataKeywords" runat="server" />
        <asp:TextBox ID="txtMetadataKeywords" runat="server" />
    </div>
    <div>
        <asp:Label ID="lblRedirectURL" runat="server" Text="Redirect URL" />
        <asp:TextBox ID="txtRedirectURL" runat="server" />
    </div>
    <div>
        <asp:Label ID="lblCanonicalURL" runat="server" Text="Canonical URL" />
        <asp:TextBox ID="txtCanonicalURL" runat="server" />
    </div>
    <asp:LinkButton ID="BAddArt" runat="server" ValidationGroup="psForm" OnClick="BAddArt_Click" />
    <asp:LinkButton ID="BRAddArticle" runat="server" CausesValidation="false" OnClick="BRAddArticle_Click" />
</div>
