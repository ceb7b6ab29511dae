<%@ Control Language="C#" AutoEventWireup="true" Inherits="galdeno.Modules.ContentPro.FirstPage" %>
<%@ Register TagPrefix="ui" Namespace="System.Web.UI" Assembly="System.Web" %>
<asp:HiddenField ID="hdnFieldSetId" runat="server" />
<asp:HiddenField ID="hdnType" runat="server" />
<asp:HiddenField ID="hdnPass" runat="server" />
<asp:HiddenField ID="hdnFieldSetName" runat="server" />
<asp:HiddenField ID="H_Type" runat="server" />
<asp:HiddenField ID="H_FSet" runat="server" />
<asp:HiddenField ID="HiddenField1" runat="server" />
<asp:HiddenField ID="H_ModuleID" runat="server" />
<asp:HiddenField ID="H_Name" runat="server" />
<asp:HiddenField ID="H_TabID" runat="server" />
<div id="pnlStepOne" runat="server">
    <ui:UserControl ID="FixEditor" runat="server" />
    <div>
        <asp:LinkButton ID="BBlog" runat="server" CausesValidation="false" OnClick="BBlog_Click" />
        <asp:LinkButton ID="BArticle" runat="server" CausesValidation="false" OnClick="BArticle_Click" />
        <asp:LinkButton ID="btnGallery" runat="server" Text="Gallery" CausesValidation="false" OnClick="btnGallery_Click" />
        <asp:LinkButton ID="btnSimpleSlider" runat="server" Text="Simple slider" CausesValidation="false" OnClick="btnSimpleSlider_Click" />
    </div>
    <div>
        <asp:Label ID="Newslbl" runat="server" />
        <asp:LinkButton ID="BNews" runat="server" CausesValidation="false" OnClick="BNews_Click" />
    </div>
    <div>
        <asp:Label ID="Eventlbl" runat="server" />
        <asp:LinkButton ID="BEvent" runat="server" CausesValidation="false" OnClick="BEvent_Click" />
    </div>
    <div>
        <asp:Label ID="FPImportlbl" runat="server" />
        <asp:LinkButton ID="FPImport" runat="server" CausesValidation="false" OnClick="FPImport_Click" />
    </div>
    <asp:LinkButton ID="BDisplaySetttings" runat="server" Text="Display settings" CausesValidation="false" OnClick="BDisplaySetttings_Click" />
    <asp:LinkButton ID="btnCancel" runat="server" Text="Cancel" CausesValidation="false" OnClick="btnCancel_Click" />
</div>
<div id="pnlStepFieldSet" runat="server">
    <h2><asp:Label ID="CreatinFSlbl" runat="server" /></h2>
    <div>
        <asp:Label ID="NameFSlbl" runat="server" />
        <asp:TextBox ID="txtFieldSetName" runat="server" />
        <asp:RequiredFieldValidator ID="valFieldSetName" runat="server" ControlToValidate="txtFieldSetName" ValidationGroup="FieldSet" Display="Dynamic" ErrorMessage="Please enter a name." />
    </div>
    <asp:LinkButton ID="BNextFieldSet" runat="server" ValidationGroup="FieldSet" OnClick="BNextFieldSet_Click" />
</div>
<div id="pnlStepCategories" runat="server">
    <h2><asp:Label ID="CatFSlbl" runat="server" /></h2>
    <asp:RadioButtonList ID="RBCat" runat="server" />
    <div>
        <asp:Label ID="FirstCatNamelbl" runat="server" />
        <asp:TextBox ID="txtCategoryName" runat="server" />
    </div>
    <div>
        <asp:Label ID="FirstParentlbl" runat="server" />
        <asp:DropDownList ID="DDAddCategory" runat="server">
            <asp:ListItem Value="None">None</asp:ListItem>
        </asp:DropDownList>
    </div>
    <asp:LinkButton ID="BAddCategory" runat="server" CausesValidation="false" OnClick="BAddCategory_Click" />
    <asp:LinkButton ID="BNextCategories" runat="server" CausesValidation="false" OnClick="BNextCategories_Click" />
</div>
<div id="pnlStepAddArt" runat="server">
    <asp:LinkButton ID="BNextShow" runat="server" CausesValidation="false" OnClick="BNextShow_Click" />
</div>
<div id="pnlStepShow" runat="server">
    <div>
        <asp:Label ID="Modelbl" runat="server" />
        <asp:RadioButtonList ID="RBListArt" runat="server" AutoPostBack="true" OnSelectedIndexChanged="RBListArt_SelectedIndexChanged">
            <asp:ListItem Value="List">List</asp:ListItem>
            <asp:ListItem Value="Article">Article</asp:ListItem>
        </asp:RadioButtonList>
    </div>
    <div>
        <asp:Label ID="selectTemplatelbl" runat="server" />
        <asp:DropDownList ID="DDTemplate" runat="server" DataTextField="TemplateName" />
        <asp:LinkButton ID="BSelectTemplate" runat="server" CausesValidation="false" OnClick="BSelectTemplate_Click" />
    </div>
    <div>
        <asp:Label ID="SelectTempListlbl" runat="server" />
        <asp:DropDownList ID="DDTemplateList" runat="server" DataTextField="TemplateName" />
    </div>
    <asp:Label ID="TreeOnelbl" runat="server" />
    <asp:Label ID="TreeAlllbl" runat="server" />
    <div>
        <asp:Label ID="SelectSamePage" runat="server" />
        <asp:CheckBox ID="SamePage" runat="server" AutoPostBack="true" OnCheckedChanged="SamePage_CheckedChanged" />
        <asp:CheckBox ID="OtherPage" runat="server" AutoPostBack="true" OnCheckedChanged="OtherPage_CheckedChanged" />
    </div>
    <div>
        <asp:Label ID="SelectTabID" runat="server" />
        <asp:DropDownList ID="TabID" runat="server" DataTextField="TabName" DataValueField="TabID" />
    </div>
    <div>
        <asp:Label ID="SelectArticlelbl" runat="server" />
        <asp:DropDownList ID="DDSelectArticle" runat="server" DataTextField="Url" />
    </div>
    <asp:LinkButton ID="BFinish" runat="server" CausesValidation="false" OnClick="BFinish_Click" />
</div>
