<%@ Control Language="C#" AutoEventWireup="true" Inherits="galdeno.Modules.ContentPro.DisplayOptions" %>
<asp:HiddenField ID="H_TabID" runat="server" />
<div id="pnlStepOne" runat="server">
    <h2><asp:Label ID="TemplateArtHeadlbl" runat="server" /></h2>
    <div>
        <asp:Label ID="SelectDynamiclbl" runat="server" />
        <asp:RadioButton ID="CArticle" runat="server" GroupName="ViewType" AutoPostBack="true" OnCheckedChanged="CArticle_CheckedChanged" />
        <asp:RadioButton ID="CDynamic" runat="server" GroupName="ViewType" AutoPostBack="true" OnCheckedChanged="CDynamic_CheckedChanged" />
        <asp:RadioButton ID="CCategoryTag" runat="server" GroupName="ViewType" AutoPostBack="true" OnCheckedChanged="CCategoryTag_CheckedChanged" />
        <asp:RadioButton ID="CArchive" runat="server" GroupName="ViewType" AutoPostBack="true" OnCheckedChanged="CArchive_CheckedChanged" />
    </div>
    <div id="selectListArtDiv" runat="server">
        <asp:Label ID="SelectModelbl" runat="server" />
        <asp:RadioButton ID="ListMode" runat="server" GroupName="ListOrArticle" AutoPostBack="true" OnCheckedChanged="ListMode_CheckedChanged" />
        <asp:RadioButton ID="ArticleMode" runat="server" GroupName="ListOrArticle" AutoPostBack="true" OnCheckedChanged="ArticleMode_CheckedChanged" />
    </div>
    <div id="DDSelectFSetDiv" runat="server">
        <asp:Label ID="SelectFSetlbl" runat="server" />
        <asp:DropDownList ID="DDSelectFSet" runat="server" AutoPostBack="true" DataTextField="FieldSetName" DataValueField="FieldSetID" OnSelectedIndexChanged="DDSelectFSet_SelectedIndexChanged" />
        <asp:RequiredFieldValidator ID="valDDSelectFSet" runat="server" ControlToValidate="DDSelectFSet" InitialValue="0" Display="Dynamic" ErrorMessage="Please select a content set." />
    </div>
    <div id="DDSelectFSetDynDiv" runat="server">
        <asp:Label ID="SelectFSetDynlbl" runat="server" />
        <asp:DropDownList ID="DDFSetDyn" runat="server" AutoPostBack="true" DataTextField="FieldSetName" DataValueField="FieldSetID" OnSelectedIndexChanged="DDFSetDyn_SelectedIndexChanged" />
    </div>
    <div id="DDSelectArtDiv" runat="server">
        <asp:Label ID="SelectArticlelbl" runat="server" Text="Article" />
        <asp:DropDownList ID="DDSelectArticle" runat="server" DataTextField="Title" DataValueField="ContentID" />
    </div>
    <div id="SettingsSection" runat="server">
        <div id="BootstrapDiv" runat="server">
            <input type="checkbox" id="AddBootstrap" runat="server" />
            <asp:Label ID="lblBootstrap" runat="server" />
        </div>
        <div id="SocialGroupsDiv" runat="server">
            <input type="checkbox" id="SocialGroups" runat="server" />
            <asp:Label ID="SocialGroupslbl" runat="server" />
        </div>
        <div id="PagingDiv" runat="server">
            <input type="checkbox" id="PagingCB" runat="server" />
            <asp:Label ID="Paginglbl" runat="server" />
        </div>
        <div id="ScrollingDiv" runat="server">
            <input type="checkbox" id="ScrollingCB" runat="server" />
            <asp:Label ID="Scrollinglbl" runat="server" />
        </div>
        <div id="SitemapDiv" runat="server">
            <input type="checkbox" id="SitemapCheck" runat="server" />
            <asp:Label ID="Sitemaplbl" runat="server" />
        </div>
        <div id="NumberOfArticles" runat="server">
            <asp:Label ID="lblNumberOfArticles" runat="server" />
            <asp:TextBox ID="NumArttxt" runat="server" />
        </div>
        <div id="ModuleUrlDiv" runat="server">
            <input type="checkbox" id="ModuleUrlcheck" runat="server" />
            <asp:Label ID="ModuleUrllbl" runat="server" />
        </div>
        <div id="AllowCommentsDiv" runat="server">
            <input type="checkbox" id="AllowCommentscheck" runat="server" clientidmode="Static" />
            <asp:Label ID="AllowCommentslbl" runat="server" />
            <asp:Label ID="AllowCommentsLoginlbl" runat="server" ClientIDMode="Static" />
            <asp:DropDownList ID="DDAllowCommentsLogin" runat="server" ClientIDMode="Static">
                <asp:ListItem Value="0">Nobody</asp:ListItem>
                <asp:ListItem Value="1">Anyone</asp:ListItem>
                <asp:ListItem Value="2">Registered users</asp:ListItem>
            </asp:DropDownList>
        </div>
        <div id="AbsoluteUrlDiv" runat="server">
            <input type="checkbox" id="AbsoluteUrlCheck" runat="server" />
            <asp:Label ID="AbsoluteUrllbl" runat="server" />
        </div>
        <div id="DivUseMeta" runat="server">
            <input type="checkbox" id="UseMetaCheck" runat="server" />
            <asp:Label ID="lblUseMeta" runat="server" />
        </div>
        <div id="DivRelated" runat="server">
            <input type="checkbox" id="RelatedCheck" runat="server" onserverchange="RelatedContentCheck_CheckedChanged" onclick="this.form.submit();" />
            <asp:Label ID="Relatedlbl" runat="server" />
        </div>
        <div id="DivNumRelated" runat="server">
            <asp:Label ID="NumRelatedlbl" runat="server" />
            <input type="text" id="NumRelatedtxt" runat="server" value="3" />
        </div>
    </div>
    <div id="DDSelectTemplateDynDiv" runat="server">
        <asp:Label ID="SelectTemplateDynlbl" runat="server" />
        <asp:DropDownList ID="DDTemplateDyn" runat="server" DataTextField="TemplateName" DataValueField="TemplateID" />
        <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="DDTemplateDyn" InitialValue="0" Display="Dynamic" ErrorMessage="Please select a template." />
    </div>
    <div id="DDSelectTemplateDiv" runat="server">
        <asp:Label ID="SelectTemplatelbl" runat="server" />
        <asp:DropDownList ID="DDSelectTemplate" runat="server" AutoPostBack="true" DataTextField="TemplateName" DataValueField="TemplateID" OnSelectedIndexChanged="DDSelectTemplate_SelectedIndexChanged" />
        <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="DDSelectTemplate" InitialValue="0" Display="Dynamic" ErrorMessage="Please select a template." />
    </div>
    <div id="DDSelectTempListDiv" runat="server">
        <asp:Label ID="SelectTempListlbl" runat="server" />
        <asp:DropDownList ID="DDTemplateList" runat="server" DataTextField="TemplateName" DataValueField="TemplateID" />
    </div>
    <div id="DDCatTagDiv" runat="server">
        <asp:Label ID="DDCatTaglbl" runat="server" />
        <asp:DropDownList ID="DDCatTag" runat="server">
            <asp:ListItem Value="Category">Categories</asp:ListItem>
            <asp:ListItem Value="Tag">Tags</asp:ListItem>
        </asp:DropDownList>
    </div>
    <div id="DDCatTagFSetDiv" runat="server">
        <asp:Label ID="DDCatTagFSetlbl" runat="server" />
        <asp:DropDownList ID="DDCatTagFSet" runat="server" AutoPostBack="true" DataTextField="FieldSetName" DataValueField="FieldSetID" OnSelectedIndexChanged="DDCatTagFSet_SelectedIndexChanged" />
    </div>
    <div id="DDOrderDiv" runat="server">
        <asp:Label ID="OrderFieldlbl" runat="server" />
        <asp:DropDownList ID="DDOrderField" runat="server" />
        <asp:DropDownList ID="DDOrderFilter" runat="server" />
    </div>
    <div id="OtherTablblDiv" runat="server">
        <asp:CheckBox ID="OtherPageCB" runat="server" AutoPostBack="true" OnCheckedChanged="OtherPage_CheckedChanged1" />
        <asp:Label ID="SelectSamePage" runat="server" />
    </div>
    <div id="OtherTabDiv" runat="server">
        <asp:Label ID="DetailsTablbl" runat="server" Text="Details page" />
        <asp:DropDownList ID="TabID" runat="server" DataTextField="TabName" DataValueField="TabID" />
    </div>
    <asp:Label ID="lblNoCategoriesExist" runat="server" Visible="false" Text="No category was chosen." />
    <div id="TreeOneDiv" runat="server">
        <asp:Label ID="TreeOnelbl" runat="server" />
        <asp:TreeView ID="CategoryOneTreeView" runat="server" />
    </div>
    <div id="TreeAllDiv" runat="server">
        <asp:Label ID="TreeAlllbl" runat="server" />
        <asp:TreeView ID="CategoryAllTreeView" runat="server" />
    </div>
    <asp:LinkButton ID="BFinish" runat="server" OnClick="BFinish_Click" />
    <asp:LinkButton ID="RFinish" runat="server" CausesValidation="false" OnClick="RFinish_Click" />
    <asp:Label ID="Finishlbl" runat="server" />
</div>
<script type="text/javascript">
    (function () {
        var cb = document.getElementById('AllowCommentscheck');
        var dd = document.getElementById('DDAllowCommentsLogin');
        var lb = document.getElementById('AllowCommentsLoginlbl');
        if (cb && dd) {
            cb.onclick = function () { dd.style.display = cb.checked ? '' : 'none'; if (lb) { lb.style.display = dd.style.display; } };
        }
    })();
</script>
