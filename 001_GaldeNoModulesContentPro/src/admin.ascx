<%@ Control Language="C#" AutoEventWireup="true" Inherits="galdeno.Modules.ContentPro.Admin" %>
<asp:HiddenField ID="hdnFSet" runat="server" />
<asp:HiddenField ID="hdnShowInactive" runat="server" />
<asp:HiddenField ID="hdnShowChanges" runat="server" />
<asp:HiddenField ID="H_ID" runat="server" />
<asp:HiddenField ID="H_Field" runat="server" />
<asp:HiddenField ID="H_Count" runat="server" />
<asp:HiddenField ID="H_Content" runat="server" />
<div id="pnlStepOne" runat="server">
    <h2><asp:Label ID="AdminArtHeadlbl" runat="server" /></h2>
    <asp:GridView ID="DataGrid1" runat="server" AutoGenerateColumns="false" DataKeyNames="FieldSetID"
        OnRowCommand="DataGrid1_ItemCommand" OnRowUpdating="Grid_UpdatingCommand" OnRowEditing="Grid_DesignCommand"
        OnRowCancelingEdit="Grid_ShowArtCommand" OnRowDeleting="Grid_DeleteCommand" OnPageIndexChanging="DataGrid1_PageIndexChanged">
        <Columns>
            <asp:BoundField DataField="FieldSetName" HeaderText="Content set" ReadOnly="true" />
            <asp:BoundField DataField="FieldSetDescription" HeaderText="Description" ReadOnly="true" />
            <asp:ButtonField CommandName="Cancel" Text="Items" CausesValidation="false" />
            <asp:ButtonField CommandName="Edit" Text="Fields" CausesValidation="false" />
            <asp:ButtonField CommandName="Update" Text="Edit" CausesValidation="false" />
            <asp:ButtonField CommandName="Delete" Text="Delete" CausesValidation="false" />
        </Columns>
    </asp:GridView>
    <asp:LinkButton ID="BAdd" runat="server" CausesValidation="false" OnClick="BAdd_Click" />
    <asp:LinkButton ID="BExitTabID" runat="server" Text="Exit" CausesValidation="false" OnClick="BExitTabID_Click" />
</div>
<div id="pnlStepAdd" runat="server">
    <h2><asp:Label ID="NewFSHeadlbl" runat="server" /></h2>
    <div>
        <asp:Label ID="NewFSNamelbl" runat="server" />
        <asp:TextBox ID="textName" runat="server" />
        <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="textName" ValidationGroup="FSet" Display="Dynamic" ErrorMessage="Please enter a name." />
    </div>
    <div>
        <asp:Label ID="NewFSDesclbl" runat="server" />
        <asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" />
    </div>
    <div id="VersionsDiv" runat="server">
        <asp:Label ID="NumberVersionslbl" runat="server" Text="Number of versions kept" />
        <asp:TextBox ID="txtNumberVersions" runat="server" />
    </div>
    <asp:LinkButton ID="BAddFS" runat="server" ValidationGroup="FSet" OnClick="BAddArt_Click" />
    <asp:LinkButton ID="BReturn" runat="server" CausesValidation="false" OnClick="BReturn_Click" />
</div>
<div id="pnlStepAddArtN" runat="server">
    <h2><asp:Label ID="MakeActHeadlbl" runat="server" /></h2>
    <asp:CheckBox ID="Act" runat="server" />
    <asp:LinkButton ID="BRMakeAct" runat="server" CausesValidation="false" OnClick="BRMakeAct_Click" />
</div>
<div id="pnlStepDesign" runat="server">
    <h2><asp:Label ID="DesignHeadlbl" runat="server" /></h2>
    <asp:GridView ID="DGDesign" runat="server" AutoGenerateColumns="false" DataKeyNames="FieldID"
        OnRowCommand="DGDesign_ItemCommand" OnRowEditing="DGDesign_EditCommand" OnRowDeleting="DGDesign_DeleteCommand"
        OnRowDataBound="FieldOptions_RowDataBound" OnPageIndexChanging="DGDesign_PageIndexChanged">
        <Columns>
            <asp:BoundField DataField="FieldName" HeaderText="Field" ReadOnly="true" />
            <asp:TemplateField HeaderText="Options">
                <ItemTemplate>
                    <asp:LinkButton ID="AddOptions" runat="server" Text="Options" Visible="false" CausesValidation="false"
                        CommandArgument='<%# Eval("FieldID") %>' OnClick="AddOptions_Click" />
                </ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="Type">
                <ItemTemplate>
                    <%# Eval("TypeName") %>
                    <asp:HiddenField ID="RowTypeID" runat="server" Value='<%# Eval("TypeID") %>' />
                </ItemTemplate>
            </asp:TemplateField>
            <asp:ButtonField CommandName="Edit" Text="Edit" CausesValidation="false" />
            <asp:ButtonField CommandName="Delete" Text="Delete" CausesValidation="false" />
        </Columns>
    </asp:GridView>
    <asp:LinkButton ID="AddField" runat="server" CausesValidation="false" OnClick="AddField_Click" />
    <asp:LinkButton ID="BRDesign" runat="server" CausesValidation="false" OnClick="BRDesign_Click" />
</div>
<div id="pnlStepAddField" runat="server">
    <h2><asp:Label ID="AddFieldHeadlbl" runat="server" /></h2>
    <div>
        <asp:Label ID="AddFieldNamelbl" runat="server" />
        <asp:TextBox ID="txtNameAddField" runat="server" />
        <asp:CustomValidator ID="CustomValidator1" runat="server" ControlToValidate="txtNameAddField" ValidationGroup="AddField" Display="Dynamic" OnServerValidate="TextValidate" ErrorMessage="A field with this name already exists." />
        <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtNameAddField" ValidationGroup="AddField" Display="Dynamic" ErrorMessage="Please enter a name." />
    </div>
    <div>
        <asp:Label ID="AddFieldTypelbl" runat="server" />
        <asp:DropDownList ID="DDAddField" runat="server" />
        <asp:RequiredFieldValidator ID="valDDAddField" runat="server" ControlToValidate="DDAddField" InitialValue="-1" ValidationGroup="AddField" Display="Dynamic" ErrorMessage="Please choose a type." />
    </div>
    <div>
        <asp:Label ID="lblMetadata" runat="server" />
        <asp:DropDownList ID="DDMetadata" runat="server" />
    </div>
    <asp:CheckBox ID="ReqC" runat="server" />
    <asp:LinkButton ID="BAddField" runat="server" ValidationGroup="AddField" OnClick="BAddField_Click" />
    <asp:LinkButton ID="BRAddField" runat="server" CausesValidation="false" OnClick="BRAddField_Click" />
</div>
<div id="pnlStepEditField" runat="server">
    <h2><asp:Label ID="EditFieldHeadlbl" runat="server" /></h2>
    <div>
        <asp:Label ID="EditFieldNamelbl" runat="server" />
        <asp:TextBox ID="txtEditFieldName" runat="server" />
        <asp:CustomValidator ID="CustomValidator2" runat="server" ControlToValidate="txtEditFieldName" ValidationGroup="EditField" Display="Dynamic" OnServerValidate="TextValidateEdit" ErrorMessage="A field with this name already exists." />
        <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="txtEditFieldName" ValidationGroup="EditField" Display="Dynamic" ErrorMessage="Please enter a name." />
    </div>
    <div>
        <asp:Label ID="EditFieldTypelbl" runat="server" />
        <asp:DropDownList ID="DDEditField" runat="server" />
    </div>
    <div>
        <asp:Label ID="lblMetadataEdit" runat="server" />
        <asp:DropDownList ID="DDMetadataEdit" runat="server" />
    </div>
    <asp:CheckBox ID="ReqEditC" runat="server" />
    <asp:LinkButton ID="BEditField" runat="server" ValidationGroup="EditField" OnClick="BEditField_Click" />
    <asp:LinkButton ID="BREditField" runat="server" CausesValidation="false" OnClick="BREditField_Click" />
</div>
<div id="pnlStepShowArticle" runat="server">
    <h2><asp:Label ID="ArtHeadlbl" runat="server" /></h2>
    <asp:CheckBox ID="ActiveC" runat="server" AutoPostBack="true" OnCheckedChanged="ActiveC_CheckedChanged" />
    <asp:CheckBox ID="SortC" runat="server" AutoPostBack="true" OnCheckedChanged="SortC_CheckedChanged" />
    <div>
        <asp:Label ID="Categorieslbl" runat="server" />
        <select id="DDCategories" runat="server" multiple="true"></select>
        <asp:Button ID="BCategories" runat="server" CausesValidation="false" OnClick="BCategories_Click" />
    </div>
    <asp:GridView ID="DGArt" runat="server" AutoGenerateColumns="false" DataKeyNames="ContentID" AllowPaging="true" PageSize="20"
        OnRowCommand="DGArticle_RowCommand" OnRowEditing="DGArticle_EditCommand" OnRowUpdating="DGArticle_UpdatingCommand"
        OnRowCancelingEdit="DGArticle_CancelCommand" OnRowDeleting="DGArticle_DeleteCommand"
        OnPageIndexChanging="DGArt_PageIndexChanging" OnRowDataBound="DGArt_OnRowDataBound">
        <Columns>
            <asp:BoundField DataField="Sort" HeaderText="Sort" ReadOnly="true" />
            <asp:BoundField DataField="Title" HeaderText="Title" ReadOnly="true" />
            <asp:BoundField DataField="Url" HeaderText="Url" ReadOnly="true" />
            <asp:BoundField DataField="StartDT" HeaderText="Start" ReadOnly="true" />
            <asp:BoundField DataField="Active" HeaderText="Active" ReadOnly="true" />
            <asp:ButtonField CommandName="Edit" Text="Edit" CausesValidation="false" />
            <asp:ButtonField CommandName="Update" Text="Versions" CausesValidation="false" />
            <asp:ButtonField CommandName="Cancel" Text="Activate" CausesValidation="false" />
            <asp:ButtonField CommandName="Delete" Text="Delete" CausesValidation="false" />
        </Columns>
    </asp:GridView>
    <asp:LinkButton ID="BAddArtN" runat="server" CausesValidation="false" OnClick="BAddArtN_Click" />
    <asp:LinkButton ID="BRShowArt" runat="server" CausesValidation="false" OnClick="BRShowArt_Click" />
</div>
