<%@ Control Language="VB" AutoEventWireup="false" Inherits="GaldeNo.Modules.psSiteSearch.EditpsSiteSearch" %>
<%@ Register TagPrefix="dnn" TagName="Label" Src="~/controls/LabelControl.ascx" %>
<%@ Register TagPrefix="dnn" TagName="Audit" Src="~/controls/ModuleAuditControl.ascx" %>
<div class="dnnForm">
    <asp:Panel ID="pnlAdmin" runat="server" Visible="false">
        <div class="dnnFormItem">
            <dnn:Label ID="lblURL" runat="server" ControlName="tbxURL" ResourceKey="lblURL" />
            <asp:TextBox ID="tbxURL" runat="server" Columns="60" />
            <asp:RequiredFieldValidator ID="valURL" runat="server" ControlToValidate="tbxURL" Display="Dynamic" ErrorMessage="Enter the site's URL." />
            <asp:RegularExpressionValidator ID="valValidURL" runat="server" ControlToValidate="tbxURL" Display="Dynamic" ValidationExpression="https?://\S+" ErrorMessage="Enter a URL starting with http:// or https://." />
        </div>
        <div class="dnnFormItem">
            <dnn:Label ID="lblEnableSpidering" runat="server" ControlName="cbxEnableSpidering" ResourceKey="lblEnableSpidering" />
            <asp:CheckBox ID="cbxEnableSpidering" runat="server" Text="Enable spidering" />
        </div>
    </asp:Panel>
    <asp:Panel ID="pnlSearchControl" runat="server" Visible="false" />
    <asp:Panel ID="pnlSearchResults" runat="server" Visible="false" />
    <p>
        <asp:LinkButton ID="cmdUpdate" runat="server" Text="Update" />
        <asp:LinkButton ID="cmdCancel" runat="server" Text="Cancel" CausesValidation="false" />
        <asp:LinkButton ID="cmdDelete" runat="server" Text="Delete" CausesValidation="false" />
    </p>
    <dnn:Audit ID="ctlAudit" runat="server" />
</div>
