<%@ Control Language="C#" AutoEventWireup="false" Inherits="galdeno.Modules.ContentPro.Settings" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<div>
    <dnn:LabelControl ID="lblBootstrap" runat="server" />
    <asp:CheckBox ID="BYes" runat="server" AutoPostBack="true" OnCheckedChanged="BYes_CheckedChanged" />
</div>
<div>
    <dnn:LabelControl ID="Advlbl" runat="server" />
    <asp:CheckBox ID="CAdv" runat="server" OnCheckedChanged="CAdv_CheckedChanged" />
</div>
<div>
    <dnn:LabelControl ID="lblNumberOfArticles" runat="server" />
    <asp:TextBox ID="NumArttxt" runat="server" />
</div>
<div>
    <dnn:LabelControl ID="ModuleUrllbl" runat="server" />
    <asp:CheckBox ID="ModuleUrlcheck" runat="server" AutoPostBack="true" OnCheckedChanged="ModuleUrlcheck_CheckedChanged" />
</div>
<div>
    <dnn:LabelControl ID="lblSerial" runat="server" />
    <asp:TextBox ID="txtSerial" runat="server" />
    <asp:RequiredFieldValidator ID="valSerialNumber" runat="server" ControlToValidate="txtSerial" ValidationGroup="License" Display="Dynamic" ErrorMessage="Please enter a serial number." />
</div>
<div id="EvaluationButton" runat="server">
    <dnn:LabelControl ID="Label1" runat="server" />
    <asp:LinkButton ID="btnGetEval" runat="server" Text="Get an evaluation licence" CausesValidation="false" OnClick="GetEval" />
</div>
<div>
    <dnn:LabelControl ID="lblKey" runat="server" />
    <asp:TextBox ID="txtKey" runat="server" />
</div>
<asp:Literal ID="litLicensingSummary" runat="server" />
<div>
    <asp:LinkButton ID="lbValidate" runat="server" Text="Validate" ValidationGroup="License" OnClick="ValidateSerialOnClick" />
    <asp:LinkButton ID="btnDeactivate" runat="server" Text="Deactivate" CausesValidation="false" OnClick="DeactivateLicense" />
</div>
