<%@ Control Language="C#" AutoEventWireup="true" Inherits="galdeno.Modules.ContentPro.AddOptions" %>
<input type="hidden" id="H_FieldID" runat="server" />
<h2><asp:Label ID="FieldOptionslbl" runat="server" Text="Field options" /></h2>
<div id="SuccessAlert" runat="server" visible="false">Saved.</div>
<asp:LinkButton ID="AddFieldOption" runat="server" Text="Add option" CausesValidation="false" OnClick="AddFieldOption_Click" />
<asp:Label ID="NoResultslbl" runat="server" Visible="false" />
<asp:GridView ID="DGFieldOptions" runat="server" AutoGenerateColumns="false" DataKeyNames="FieldOptionsID"
    OnRowCommand="DGFieldOptions_ItemCommand" OnRowEditing="DGFieldOptions_DesignCommand" OnRowDeleting="DGFieldOptions_DeleteCommand"
    OnPageIndexChanging="DGFieldOptions_PageIndexChanged">
    <Columns>
        <asp:BoundField DataField="Text" HeaderText="Text" ReadOnly="true" />
        <asp:BoundField DataField="Value" HeaderText="Value" ReadOnly="true" />
        <asp:ButtonField CommandName="Edit" Text="Edit" CausesValidation="false" />
        <asp:ButtonField CommandName="Delete" Text="Delete" CausesValidation="false" />
    </Columns>
</asp:GridView>
<asp:LinkButton ID="BExitTabID" runat="server" Text="Back" CausesValidation="false" OnClick="BExitTabID_Click" />
<div id="pnlStepAdd" runat="server">
    <h3><asp:Label ID="Headlbl" runat="server" /></h3>
    <div>
        <asp:Label ID="FOTextlbl" runat="server" Text="Text" />
        <asp:TextBox ID="FOText" runat="server" />
    </div>
    <div>
        <asp:Label ID="FOValuelbl" runat="server" Text="Value" />
        <asp:TextBox ID="FOValue" runat="server" />
    </div>
    <asp:LinkButton ID="BAddFO" runat="server" Text="Save" OnClick="BAddFO_Click" />
    <asp:LinkButton ID="BCancel" runat="server" Text="Cancel" CausesValidation="false" OnClick="BCancel_Click" />
</div>
