<%@ Control Language="VB" AutoEventWireup="false" Inherits="GaldeNo.Modules.psSiteSearch.Settings" %>
<%@ Register TagPrefix="dnn" TagName="Label" Src="~/controls/LabelControl.ascx" %>
<%@ Register TagPrefix="dnn" TagName="Url" Src="~/controls/URLControl.ascx" %>
<div class="dnnForm">
    <div class="dnnFormItem">
        <dnn:Label ID="lblModuleView" runat="server" ControlName="ddlModuleView" ResourceKey="lblModuleView" />
        <asp:DropDownList ID="ddlModuleView" runat="server" AutoPostBack="true">
            <asp:ListItem Value="1" Text="Administration" />
            <asp:ListItem Value="2" Text="Search box" />
            <asp:ListItem Value="3" Text="Search results" />
        </asp:DropDownList>
        <asp:RequiredFieldValidator ID="valModuleView" runat="server" ControlToValidate="ddlModuleView" Display="Dynamic" ErrorMessage="Choose a view." />
    </div>
    <asp:Panel ID="pnlSearchControl" runat="server">
        <div class="dnnFormItem">
            <dnn:Label ID="lblResultsPage" runat="server" ControlName="ctlResultsPage" ResourceKey="lblResultsPage" />
            <dnn:Url ID="ctlResultsPage" runat="server" ShowTabs="true" ShowUrls="true" ShowFiles="false" />
        </div>
        <div class="dnnFormItem">
            <dnn:Label ID="lblSearchButtonType" runat="server" ControlName="rbtSubmitBtnType" ResourceKey="lblSearchButtonType" />
            <asp:DropDownList ID="rbtSubmitBtnType" runat="server" AutoPostBack="true">
                <asp:ListItem Value="LinkButton" Text="Link button" />
                <asp:ListItem Value="ImageButton" Text="Image button" />
            </asp:DropDownList>
        </div>
        <div class="dnnFormItem" id="ImageBtnURL" runat="server">
            <dnn:Label ID="lblSearchImage" runat="server" ControlName="ctlButtonFile" ResourceKey="lblSearchImage" />
            <dnn:Url ID="ctlButtonFile" runat="server" ShowFiles="true" ShowImages="true" ShowUrls="true" />
        </div>
        <div class="dnnFormItem" id="submitBtnText" runat="server">
            <dnn:Label ID="lblSubmitBtnText" runat="server" ControlName="txtSubmitText" ResourceKey="lblSubmitBtnText" />
            <asp:TextBox ID="txtSubmitText" runat="server" />
        </div>
        <div class="dnnFormItem" id="submitBtnCss" runat="server">
            <dnn:Label ID="lblSubmitBtnCss" runat="server" ControlName="tbxSubmitBtnCss" ResourceKey="lblSubmitBtnCss" />
            <asp:TextBox ID="tbxSubmitBtnCss" runat="server" />
        </div>
        <div class="dnnFormItem" id="searchInputText" runat="server">
            <dnn:Label ID="lblSearchInputText" runat="server" ControlName="tbxSearchInputText" ResourceKey="lblSearchInputText" />
            <asp:TextBox ID="tbxSearchInputText" runat="server" />
        </div>
    </asp:Panel>
    <asp:Panel ID="pnlSearchResults" runat="server">
        <div class="dnnFormItem"><dnn:Label ID="lblFilterByRole" runat="server" ControlName="cbxFilterByRol" ResourceKey="lblFilterByRole" /><asp:CheckBox ID="cbxFilterByRol" runat="server" /></div>
        <div class="dnnFormItem"><dnn:Label ID="lblShowAllSites" runat="server" ControlName="cbxShowAllSites" ResourceKey="lblShowAllSites" /><asp:CheckBox ID="cbxShowAllSites" runat="server" AutoPostBack="true" /></div>
        <div class="dnnFormItem">
            <dnn:Label ID="lblSiteURL" runat="server" ControlName="lbxSites" ResourceKey="lblSiteURL" />
            <asp:ListBox ID="lbxSites" runat="server" SelectionMode="Multiple" Rows="5" />
            <asp:RequiredFieldValidator ID="valSearchSites" runat="server" ControlToValidate="lbxSites" Display="Dynamic" ErrorMessage="Choose at least one site." />
        </div>
        <div class="dnnFormItem"><dnn:Label ID="lblShowDescription" runat="server" ControlName="cbxShowDescription" ResourceKey="lblShowDescription" /><asp:CheckBox ID="cbxShowDescription" runat="server" /></div>
        <div class="dnnFormItem">
            <dnn:Label ID="lblDescriptionLength" runat="server" ControlName="tbxDescriptionLength" ResourceKey="lblDescriptionLength" />
            <asp:TextBox ID="tbxDescriptionLength" runat="server" Columns="5" />
            <asp:RangeValidator ID="DescriptionLengthRangeValidator" runat="server" ControlToValidate="tbxDescriptionLength" Type="Integer" MinimumValue="10" MaximumValue="5000" Display="Dynamic" ErrorMessage="10 to 5000." />
        </div>
        <div class="dnnFormItem">
            <dnn:Label ID="lblDescriptionFragments" runat="server" ControlName="tbxDescriptionFragments" ResourceKey="lblDescriptionFragments" />
            <asp:TextBox ID="tbxDescriptionFragments" runat="server" Columns="5" />
            <asp:RangeValidator ID="RangeValidator5" runat="server" ControlToValidate="tbxDescriptionFragments" Type="Integer" MinimumValue="1" MaximumValue="20" Display="Dynamic" ErrorMessage="1 to 20." />
        </div>
        <div class="dnnFormItem"><dnn:Label ID="lblTitleReplace" runat="server" ControlName="tbxTitleReplace" ResourceKey="lblTitleReplace" /><asp:TextBox ID="tbxTitleReplace" runat="server" /></div>
        <div class="dnnFormItem"><dnn:Label ID="lblShowURL" runat="server" ControlName="cbxShowURL" ResourceKey="lblShowURL" /><asp:CheckBox ID="cbxShowURL" runat="server" /></div>
        <div class="dnnFormItem">
            <dnn:Label ID="lblMaxURLLength" runat="server" ControlName="tbxMaxURLLength" ResourceKey="lblMaxURLLength" />
            <asp:TextBox ID="tbxMaxURLLength" runat="server" Columns="5" />
            <asp:RangeValidator ID="RangeValidator1" runat="server" ControlToValidate="tbxMaxURLLength" Type="Integer" MinimumValue="0" MaximumValue="2000" Display="Dynamic" ErrorMessage="0 to 2000." />
        </div>
        <div class="dnnFormItem">
            <dnn:Label ID="lblResultsPerPage" runat="server" ControlName="tbxResultsPerPage" ResourceKey="lblResultsPerPage" />
            <asp:TextBox ID="tbxResultsPerPage" runat="server" Columns="5" />
            <asp:RangeValidator ID="RangeValidator2" runat="server" ControlToValidate="tbxResultsPerPage" Type="Integer" MinimumValue="1" MaximumValue="500" Display="Dynamic" ErrorMessage="1 to 500." />
        </div>
        <div class="dnnFormItem">
            <dnn:Label ID="lblMaxResults" runat="server" ControlName="tbxMaxResults" ResourceKey="lblMaxResults" />
            <asp:TextBox ID="tbxMaxResults" runat="server" Columns="5" />
            <asp:RangeValidator ID="RangeValidator3" runat="server" ControlToValidate="tbxMaxResults" Type="Integer" MinimumValue="1" MaximumValue="10000" Display="Dynamic" ErrorMessage="1 to 10000." />
        </div>
        <div class="dnnFormItem">
            <dnn:Label ID="lblQueryOperator" runat="server" ControlName="ddlQueryOperator" ResourceKey="lblQueryOperator" />
            <asp:DropDownList ID="ddlQueryOperator" runat="server"><asp:ListItem Value="OR" Text="OR" /><asp:ListItem Value="AND" Text="AND" /></asp:DropDownList>
        </div>
        <div class="dnnFormItem">
            <dnn:Label ID="lblDefaultQueryType" runat="server" ControlName="ddlDefaultQueryType" ResourceKey="lblDefaultQueryType" />
            <asp:DropDownList ID="ddlDefaultQueryType" runat="server" AutoPostBack="true"><asp:ListItem Value="STANDARD" Text="Standard" /><asp:ListItem Value="FUZZY" Text="Fuzzy" /></asp:DropDownList>
        </div>
        <div class="dnnFormItem" id="FuzzyFuzzyMinSimilarity" runat="server" visible="false">
            <dnn:Label ID="lblFuzzyMinSimilarity" runat="server" ControlName="ddlFuzzyMinSimilarity" ResourceKey="lblFuzzyMinSimilarity" />
            <asp:DropDownList ID="ddlFuzzyMinSimilarity" runat="server">
                <asp:ListItem Value="0.5" /><asp:ListItem Value="0.6" /><asp:ListItem Value="0.7" /><asp:ListItem Value="0.8" /><asp:ListItem Value="0.9" />
            </asp:DropDownList>
        </div>
        <div class="dnnFormItem" id="FuzzyPrefixLength" runat="server" visible="false">
            <dnn:Label ID="lblFuzzyPrefixLength" runat="server" ControlName="tbxFuzzyPrefixLength" ResourceKey="lblFuzzyPrefixLength" />
            <asp:TextBox ID="tbxFuzzyPrefixLength" runat="server" Columns="5" />
            <asp:RangeValidator ID="RangeValidator4" runat="server" ControlToValidate="tbxFuzzyPrefixLength" Type="Integer" MinimumValue="0" MaximumValue="10" Display="Dynamic" ErrorMessage="0 to 10." />
        </div>
        <div class="dnnFormItem"><dnn:Label ID="lblOpenFilesNewWindow" runat="server" ControlName="cbxOpenFilesNewWindow" ResourceKey="lblOpenFilesNewWindow" /><asp:CheckBox ID="cbxOpenFilesNewWindow" runat="server" /></div>
        <div class="dnnFormItem"><dnn:Label ID="lblShowLinkIcons" runat="server" ControlName="cbxShowLinkIcons" ResourceKey="lblShowLinkIcons" /><asp:CheckBox ID="cbxShowLinkIcons" runat="server" /></div>
        <div class="dnnFormItem"><dnn:Label ID="lblEnableFacetedSearch" runat="server" ControlName="cbxEnableFacetedSearch" ResourceKey="lblEnableFacetedSearch" /><asp:CheckBox ID="cbxEnableFacetedSearch" runat="server" /></div>
        <div class="dnnFormItem"><dnn:Label ID="lblRecordUserQueries" runat="server" ControlName="cbxRecordUserQueries" ResourceKey="lblRecordUserQueries" /><asp:CheckBox ID="cbxRecordUserQueries" runat="server" /></div>
        <div class="dnnFormItem"><dnn:Label ID="lblPreserveOrigURL" runat="server" ControlName="cbxPreserveOrigURL2" ResourceKey="lblPreserveOrigURL" /><asp:CheckBox ID="cbxPreserveOrigURL2" runat="server" /></div>
        <div class="dnnFormItem"><dnn:Label ID="lblHideSearchResultsForEmptyQuery" runat="server" ControlName="cbxHideSearchResultsForEmptyQuery" ResourceKey="lblHideSearchResultsForEmptyQuery" /><asp:CheckBox ID="cbxHideSearchResultsForEmptyQuery" runat="server" /></div>
    </asp:Panel>
    <div class="dnnFormItem">
        <dnn:Label ID="lblIndexAnalyzer" runat="server" ControlName="ddlAnalyzer" ResourceKey="lblIndexAnalyzer" />
        <asp:DropDownList ID="ddlAnalyzer" runat="server"><asp:ListItem Value="StandardAnalyzer" Text="Standard" /><asp:ListItem Value="CJKAnalyzer" Text="CJK (Chinese, Japanese, Korean)" /></asp:DropDownList>
    </div>
    <div class="dnnFormItem">
        <dnn:Label ID="lblSerial" runat="server" ControlName="txtSerial" ResourceKey="lblSerial" />
        <asp:TextBox ID="txtSerial" runat="server" />
        <asp:RequiredFieldValidator ID="valSerialNumber" runat="server" ControlToValidate="txtSerial" Display="Dynamic" ValidationGroup="psLicence" ErrorMessage="Enter the serial number." />
    </div>
    <div class="dnnFormItem" id="EvaluationButton" runat="server">
        <dnn:Label ID="Label1" runat="server" ControlName="btnGetEval" ResourceKey="Label1" />
        <asp:LinkButton ID="btnGetEval" runat="server" OnClick="GetEval" CausesValidation="false" Text="Get an evaluation licence" />
    </div>
    <div class="dnnFormItem">
        <dnn:Label ID="lblKey" runat="server" ControlName="txtKey" ResourceKey="lblKey" />
        <asp:TextBox ID="txtKey" runat="server" TextMode="MultiLine" Rows="3" Columns="50" />
    </div>
    <div class="dnnFormItem"><asp:Literal ID="litLicensingSummary" runat="server" /></div>
    <p>
        <asp:LinkButton ID="lbValidate" runat="server" OnClick="ValidateSerialOnClick" ValidationGroup="psLicence" Text="Validate serial" />
        <asp:LinkButton ID="btnDeactivate" runat="server" OnClick="DeactivateLicense" CausesValidation="false" Text="Deactivate licence" />
    </p>
</div>
