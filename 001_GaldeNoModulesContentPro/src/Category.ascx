<%@ Control Language="C#" AutoEventWireup="true" Inherits="galdeno.Modules.ContentPro.Category" %>
<asp:HiddenField ID="hndCatID" runat="server" />
<asp:HiddenField ID="H_ParentCatID" runat="server" />
<div id="pnlStepOne" runat="server">
    <h2><asp:Label ID="AdminCatHeadlbl" runat="server" /></h2>
    <div>
        <asp:DropDownList ID="DDTagCat" runat="server" AutoPostBack="true" OnSelectedIndexChanged="DDTagCat_SelectedIndexChanged1" />
    </div>
    <asp:Label ID="Label2" runat="server" Text="There are no categories yet." />
    <asp:TreeView ID="TreeView1" runat="server" OnSelectedNodeChanged="TreeView1_SelectedNodeChanged" />
    <asp:PlaceHolder ID="Categoryprogress" runat="server"><div>Saved.</div></asp:PlaceHolder>
    <h3><asp:Label ID="AddNewCatlbl" runat="server" /></h3>
    <div>
        <asp:Label ID="AddCatNamelbl" runat="server" />
        <asp:TextBox ID="txtAdd" runat="server" AutoPostBack="true" OnTextChanged="txtAddChanged" />
        <asp:RequiredFieldValidator ID="txtAddRV" runat="server" ControlToValidate="txtAdd" ValidationGroup="Category" Display="Dynamic" ErrorMessage="Please enter a name." />
    </div>
    <div>
        <asp:Label ID="lblCatDescription" runat="server" />
        <asp:TextBox ID="txtCatDescription" runat="server" TextMode="MultiLine" />
    </div>
    <div>
        <asp:Label ID="AddCatParentlbl" runat="server" />
        <asp:DropDownList ID="ParentDDL" runat="server" />
    </div>
    <div id="IsTag" runat="server">
        <asp:Label ID="IsTaglbl" runat="server" />
        <asp:CheckBox ID="IsTagchck" runat="server" AutoPostBack="true" OnCheckedChanged="IsTagchck_CheckedChanged1" />
    </div>
    <div>
        <asp:Label ID="PublicCatTaglbl" runat="server" />
        <asp:CheckBox ID="PublicCatTagChck" runat="server" />
    </div>
    <div>
        <asp:Label ID="CatUrllbl" runat="server" />
        <asp:TextBox ID="CatUrltxt" runat="server" />
        <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="CatUrltxt" ValidationGroup="Category" Display="Dynamic" ErrorMessage="Please enter a URL name." />
    </div>
    <asp:LinkButton ID="BAddNew" runat="server" ValidationGroup="Category" OnClick="BAddNew_Click" />
    <asp:LinkButton ID="CancelCat" runat="server" CausesValidation="false" OnClick="CancelCat_Click" />
    <asp:LinkButton ID="DeleteCat" runat="server" CausesValidation="false" OnClick="DeleteCat_Click" />
    <asp:LinkButton ID="Exitbtn" runat="server" CausesValidation="false" OnClick="Exitbtn_Click" />
</div>
