<%@ Control Language="C#" AutoEventWireup="true" Inherits="GaldeNo.Modules.psPageCache.Settings" %>
<%@ Register TagPrefix="dnn" TagName="Label" Src="~/controls/LabelControl.ascx" %>
<div class="dnnForm">
    <div class="dnnFormItem">
        <dnn:Label ID="lblSerial" runat="server" ControlName="txtSerial" ResourceKey="lblSerial" />
        <asp:TextBox ID="txtSerial" runat="server" />
        <asp:RequiredFieldValidator ID="valSerialNumber" runat="server" ControlToValidate="txtSerial" Display="Dynamic" ErrorMessage="Enter the serial number." />
    </div>
    <div class="dnnFormItem" id="EvaluationButton" runat="server">
        <dnn:Label ID="Label1" runat="server" ControlName="btnGetEval" ResourceKey="Label1" />
        <asp:LinkButton ID="btnGetEval" runat="server" OnClick="GetEval" CausesValidation="false" Text="Get an evaluation licence" />
    </div>
    <div class="dnnFormItem">
        <dnn:Label ID="lblKey" runat="server" ControlName="txtKey" ResourceKey="lblKey" />
        <asp:TextBox ID="txtKey" runat="server" />
    </div>
    <div class="dnnFormItem"><asp:Literal ID="litLicensingSummary" runat="server" /></div>
    <ul class="dnnActions">
        <li><asp:LinkButton ID="lbValidate" runat="server" OnClick="ValidateSerialOnClick" Text="Validate serial" /></li>
        <li><asp:LinkButton ID="btnDeactivate" runat="server" OnClick="DeactivateLicense" CausesValidation="false" Text="Deactivate licence" /></li>
    </ul>
</div>
