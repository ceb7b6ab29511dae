<%@ Control Language="C#" AutoEventWireup="true" Inherits="galdeno.Modules.ContentPro.Template" %>
<asp:HiddenField ID="H_ID" runat="server" />
<div id="pnlStepOne" runat="server">
    <h2><asp:Label ID="TemplateHeadlbl" runat="server" /></h2>
    <div>
        <asp:Label ID="FilterFSetlbl" runat="server" />
        <asp:DropDownList ID="DDFilterFSet" runat="server" AutoPostBack="true" OnSelectedIndexChanged="DDFilterFSet_SelectedIndexChanged" />
    </div>
    <asp:GridView ID="DGTemplates" runat="server" AutoGenerateColumns="false" DataKeyNames="TemplateID"
        OnRowCommand="DGTemplates_ItemCommand" OnRowEditing="DGTemplates_EditCommand" OnRowDeleting="DGTemplates_DeleteCommand">
        <Columns>
            <asp:BoundField DataField="TemplateName" HeaderText="TemplateName" ReadOnly="true" />
            <asp:BoundField DataField="FieldSetName" HeaderText="FieldSetName" ReadOnly="true" />
            <asp:ButtonField CommandName="Edit" Text="Edit" HeaderText="Edit" CausesValidation="false" />
            <asp:ButtonField CommandName="Delete" Text="Delete" HeaderText="Delete" CausesValidation="false" />
        </Columns>
    </asp:GridView>
    <asp:LinkButton ID="BAddTemplate" runat="server" CausesValidation="false" OnClick="BAddTemplate_Click" />
    <asp:LinkButton ID="BReturnAddTemplate" runat="server" CausesValidation="false" OnClick="BReturnAddTemplate_Click" />
</div>
<div id="pnlStepAddTemplate" runat="server">
    <h2><asp:Label ID="AddTemplatesHeadlbl" runat="server" /></h2>
    <div>
        <asp:Label ID="AddTName" runat="server" />
        <asp:TextBox ID="txtAddTName" runat="server" />
    </div>
    <div>
        <asp:Label ID="lblTemplateType" runat="server" Text="Template type" />
        <asp:DropDownList ID="ddlTemplateType" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlTemplateType_SelectedIndexChanged">
            <asp:ListItem Value="1">Article</asp:ListItem>
            <asp:ListItem Value="2">List</asp:ListItem>
            <asp:ListItem Value="3">Category / tag</asp:ListItem>
            <asp:ListItem Value="4">Archive</asp:ListItem>
        </asp:DropDownList>
    </div>
    <div>
        <asp:Label ID="AddTFieldSet" runat="server" />
        <asp:DropDownList ID="DDAddTFieldSet" runat="server" />
    </div>
    <asp:LinkButton ID="BAddTemplates" runat="server" CausesValidation="false" OnClick="BAddTemplates_Click" />
    <asp:LinkButton ID="BRAddTemplate" runat="server" CausesValidation="false" OnClick="BRAddTemplate_Click" />
</div>
<div id="pnlStepDesignTemplate" runat="server">
    <h2><asp:Label ID="DesignTemplatesHeadlbl" runat="server" /></h2>
    <asp:TextBox ID="textarea" runat="server" TextMode="MultiLine" Rows="25" Columns="100" />
    <div>
        <asp:LinkButton ID="BEditTemplate" runat="server" CausesValidation="false" OnClick="BEditTemplate_Click" />
        <asp:LinkButton ID="BREditTemplate" runat="server" CausesValidation="false" OnClick="BREditTemplate_Click" />
    </div>
    <h2 id="HelpTemplateh2" runat="server"></h2>
    <h3><asp:Label ID="HelpTemplatesHeadlbl" runat="server" /></h3>
    <div><asp:Label ID="HelpTemplateNamelbl" runat="server" /> <asp:Label ID="HelpCTemplatelbl" runat="server" /></div>
    <div><asp:Label ID="HelpTemplateLocationlbl" runat="server" /> <asp:Label ID="HelpCTemplateLocationlbl" runat="server" /></div>
    <asp:Label ID="Modellbl" runat="server" />
    <asp:GridView ID="DGContent" runat="server" AutoGenerateColumns="false">
        <Columns>
            <asp:BoundField DataField="Content" HeaderText="Content" ReadOnly="true" />
            <asp:BoundField DataField="FieldName" HeaderText="FieldName" ReadOnly="true" />
        </Columns>
    </asp:GridView>
    <asp:Label ID="Itemlbl" runat="server" />
    <asp:GridView ID="DGItemRazor" runat="server" AutoGenerateColumns="false">
        <Columns>
            <asp:BoundField DataField="Content" HeaderText="Content" ReadOnly="true" />
            <asp:BoundField DataField="FieldName" HeaderText="FieldName" ReadOnly="true" />
        </Columns>
    </asp:GridView>
    <div><asp:Label ID="Helplbl" runat="server" /></div>
    <div><asp:Label ID="Urllbl" runat="server" /> <asp:Label ID="Label1" runat="server" Text="@Item.Content.Url" /></div>
    <div><asp:Label ID="UrlExplain" runat="server" /></div>
    <asp:Label ID="TemplateDefault2" runat="server" />
</div>
