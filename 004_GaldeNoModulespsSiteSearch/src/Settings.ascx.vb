' Provides the settings editor for a site search module on a DotNetNuke page. LoadSettings fills
' the form from the tab-module settings on the first request only, and UpdateSettings writes every
' field back as a string. PopulateSitesList binds the list of sites, and SelectSites then marks
' the ones named in the comma-separated SiteURLID setting; toggling the all-sites checkbox rebinds
' that list from a wider or narrower query. The other change handlers only show or hide dependent
' fields. The licence serial and key are portal-wide settings, and three handlers validate,
' deactivate or fetch a licence through LicenseValidation.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities


Partial Public Class Settings
    Inherits Entities.Modules.ModuleSettingsBase
    ''' <summary>
    ''' Shows only the panel that belongs to the chosen module view. Everything is hidden first, so
    ''' a view that matches neither DisplayFmt.SearchControlOnly nor DisplayFmt.SearchResultsOnly
    ''' leaves both panels and both button sub-fields hidden.
    ''' </summary>
    Protected Sub ddlModuleView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlModuleView.SelectedIndexChanged
        pnlSearchControl.Visible = False
        pnlSearchResults.Visible = False
        ImageBtnURL.Visible = False
        submitBtnText.Visible = False
        If ddlModuleView.SelectedValue = DisplayFmt.SearchControlOnly Then
            pnlSearchControl.Visible = True
        ElseIf ddlModuleView.SelectedValue = DisplayFmt.SearchResultsOnly Then
            pnlSearchResults.Visible = True
        End If
    End Sub

#Region " Base Method Implementations "

    ''' <summary>
    ''' LoadSettings loads the settings from the Database and displays them
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Sub LoadSettings()
        ' Any exception here goes to ProcessModuleLoadException and ends the load. Fields not yet
        ' reached keep their markup values. Assigning a SelectedValue that is not in a list also
        ' throws and lands here.
        Try

            ' Both panels start hidden on every call, postbacks included, so that only the panel
            ' matching the stored view is shown below.
            pnlSearchControl.Visible = False
            pnlSearchResults.Visible = False
            ' Defaults used when DescriptionLength or MaxFragments is missing or not an integer.
            Dim intDescriptionLength As Integer = 100
            Dim intDescriptionFragments As Integer = 3

            ' Settings are copied into the controls only on the first request. On postbacks the
            ' controls keep the values the user posted, so edits are not overwritten before
            ' UpdateSettings reads them.
            If Not Page.IsPostBack Then
                ' Binds the site list first, so the stored site selection can be applied to the
                ' items it creates.
                LoadSiteURLs()
                ' A missing key in TabModuleSettings yields Nothing, and VB string comparison
                ' treats that as equal to "". Each guard of this form therefore skips both absent
                ' and empty settings.
                If Not CStr(TabModuleSettings("ModuleView")) = "" Then
                    ' Round-trips through CInt so that the stored value becomes plain integer text
                    ' before it is matched against the list values; non-numeric text throws into
                    ' the outer Catch.
                    ddlModuleView.SelectedValue = CStr(CInt(TabModuleSettings("ModuleView")))

                    If ddlModuleView.SelectedValue = DisplayFmt.SearchControlOnly Then
                        pnlSearchControl.Visible = True
                    ElseIf ddlModuleView.SelectedValue = DisplayFmt.SearchResultsOnly Then
                        pnlSearchResults.Visible = True
                    End If
                End If
                If Not CStr(TabModuleSettings("SiteURLID")) = "" Then
                End If

                Dim txtContent As DotNetNuke.UI.UserControls.UrlControl
                txtContent = ctlResultsPage
                ' The stored SearchControlPage value is loaded into ctlResultsPage, the same
                ' control UpdateSettings reads it back from.
                If Not CStr(TabModuleSettings("SearchControlPage")) = "" Then
                    txtContent.Url = CStr(TabModuleSettings("SearchControlPage"))
                End If

                If Not CStr(TabModuleSettings("FilterByRole")) = "" Then
                    ' Booleans are stored as CStr(Checked), that is "True" or "False", which CBool
                    ' reads back here.
                    cbxFilterByRol.Checked = CBool(TabModuleSettings("FilterByRole"))
                End If
                If Not CStr(TabModuleSettings("ShowDescription")) = "" Then
                    cbxShowDescription.Checked = CBool(TabModuleSettings("ShowDescription"))
                Else
                    cbxShowDescription.Checked = True
                End If
                Dim iUrlLength As Integer
                ' TryParse leaves the text box at its markup value when URLLength is missing or
                ' non-numeric. For example, "abc" is ignored, while "080" is shown as "80".
                If Integer.TryParse((CStr(TabModuleSettings("URLLength"))), iUrlLength) Then
                    tbxMaxURLLength.Text = CStr(iUrlLength)
                End If

                If Not CStr(TabModuleSettings("ResultsPerPage")) = "" Then
                    tbxResultsPerPage.Text = CStr(TabModuleSettings("ResultsPerPage"))
                Else
                    ' Defaults of 10 results per page and 100 maximum results apply when no value
                    ' is stored.
                    tbxResultsPerPage.Text = "10"
                End If
                If Not CStr(TabModuleSettings("MaxResults")) = "" Then
                    tbxMaxResults.Text = CStr(TabModuleSettings("MaxResults"))
                Else
                    tbxMaxResults.Text = "100"
                End If
                If Not CStr(TabModuleSettings("QueryOperator")) = "" Then
                    ddlQueryOperator.SelectedValue = CStr(TabModuleSettings("QueryOperator"))
                End If
                If Not CStr(TabModuleSettings("OpenFilesInNewWindow")) = "" Then
                    cbxOpenFilesNewWindow.Checked = CBool(TabModuleSettings("OpenFilesInNewWindow"))
                Else
                    cbxOpenFilesNewWindow.Checked = False
                End If
                If Not CStr(TabModuleSettings("ShowLinkIcons")) = "" Then
                    cbxShowLinkIcons.Checked = CBool(TabModuleSettings("ShowLinkIcons"))
                Else
                    cbxShowLinkIcons.Checked = True
                End If
                If Not CStr(TabModuleSettings("EnableFacetedSearch")) = "" Then
                    cbxEnableFacetedSearch.Checked = CBool(TabModuleSettings("EnableFacetedSearch"))
                Else
                    cbxEnableFacetedSearch.Checked = False
                End If
                If Not CStr(TabModuleSettings("RecordQueries")) = "" Then
                    cbxRecordUserQueries.Checked = CBool(TabModuleSettings("RecordQueries"))
                Else
                    cbxRecordUserQueries.Checked = False
                End If
                If Not CStr(TabModuleSettings("ShowURL")) = "" Then
                    cbxShowURL.Checked = CBool(TabModuleSettings("ShowURL"))
                Else
                    cbxShowURL.Checked = True
                End If
                If Not CStr(TabModuleSettings("ShowAllSites")) = "" Then
                    cbxShowAllSites.Checked = CBool(TabModuleSettings("ShowAllSites"))
                    ' The list then holds every portal's sites, so their stored selections show.
                    If cbxShowAllSites.Checked Then cbxShowAllSites_CheckedChanged(cbxShowAllSites, EventArgs.Empty)
                Else
                    cbxShowAllSites.Checked = False
                End If
                If Not CStr(TabModuleSettings("DefaultSearchType")) = "" Then
                    ddlDefaultQueryType.SelectedValue = CStr(TabModuleSettings("DefaultSearchType"))
                End If
                If Not CStr(TabModuleSettings("FuzzyMinSimilarity")) = "" Then
                    ddlFuzzyMinSimilarity.SelectedValue = CStr(TabModuleSettings("FuzzyMinSimilarity"))
                Else
                    ' The default "0.7" has to exist as an item value in ddlFuzzyMinSimilarity, or
                    ' the assignment throws.
                    ddlFuzzyMinSimilarity.SelectedValue = "0.7"
                End If
                If Not CStr(TabModuleSettings("FuzzyPrefixLength")) = "" Then
                    tbxFuzzyPrefixLength.Text = CStr(TabModuleSettings("FuzzyPrefixLength"))
                Else
                    tbxFuzzyPrefixLength.Text = "2"
                End If

                ' Uses the value just loaded, so the fuzzy-only fields appear when the stored
                ' default search type is FUZZY. This code only ever turns them on and otherwise
                ' leaves their initial state.
                If ddlDefaultQueryType.SelectedValue = "FUZZY" Then
                    FuzzyFuzzyMinSimilarity.Visible = True
                    FuzzyPrefixLength.Visible = True
                End If
                If Not CStr(TabModuleSettings("PreserveOrigURL")) = "" Then
                    cbxPreserveOrigURL2.Checked = CBool(TabModuleSettings("PreserveOrigURL"))
                Else
                    cbxPreserveOrigURL2.Checked = False
                End If
                Dim iDscLength As Integer
                ' As with URLLength, but a missing or non-integer value falls back to
                ' intDescriptionLength (100).
                If Integer.TryParse((CStr(TabModuleSettings("DescriptionLength"))), iDscLength) Then
                    tbxDescriptionLength.Text = CStr(iDscLength)
                Else
                    tbxDescriptionLength.Text = intDescriptionLength
                End If

                If Not CStr(TabModuleSettings("TitleReplace")) = "" Then
                    tbxTitleReplace.Text = CStr(TabModuleSettings("TitleReplace"))
                End If
                If Not CStr(TabModuleSettings("HideSearchResultsForEmptyQuery")) = "" Then
                    cbxHideSearchResultsForEmptyQuery.Checked = CBool(TabModuleSettings("HideSearchResultsForEmptyQuery"))
                Else
                    cbxHideSearchResultsForEmptyQuery.Checked = False
                End If

                Dim iDescFrags As Integer
                ' Falls back to intDescriptionFragments (3) when MaxFragments is missing or not an
                ' integer.
                If Integer.TryParse(CStr(TabModuleSettings("MaxFragments")), iDescFrags) Then
                    tbxDescriptionFragments.Text = CStr(iDescFrags)
                Else
                    tbxDescriptionFragments.Text = intDescriptionFragments
                End If

                ImageBtnURL.Visible = False
                submitBtnText.Visible = False

                ' Only the exact strings "LinkButton" and "ImageButton" select a radio item and
                ' reveal its sub-field. Any other stored value leaves both hidden and the radio
                ' list unchanged.
                If CStr(TabModuleSettings("SearchButtonType")) = "LinkButton" Then
                    submitBtnText.Visible = True
                    rbtSubmitBtnType.SelectedValue = "LinkButton"
                ElseIf CStr(TabModuleSettings("SearchButtonType")) = "ImageButton" Then
                    ImageBtnURL.Visible = True
                    rbtSubmitBtnType.SelectedValue = "ImageButton"
                End If

                Dim txtImageContent As DotNetNuke.UI.UserControls.UrlControl
                txtImageContent = ctlButtonFile
                If Not CStr(TabModuleSettings("SearchButtonImageURL")) = "" Then
                    txtImageContent.Url = CStr(TabModuleSettings("SearchButtonImageURL"))
                End If

                If Not CStr(TabModuleSettings("LinkButtonText")) = "" Then
                    txtSubmitText.Text = CStr(TabModuleSettings("LinkButtonText"))
                End If

                If Not CStr(TabModuleSettings("SearchButtonCss")) = "" Then
                    tbxSubmitBtnCss.Text = CStr(TabModuleSettings("SearchButtonCss"))
                Else
                    tbxSubmitBtnCss.Text = "psSearchTxtBtn"
                End If

                If Not CStr(TabModuleSettings("SearchInputText")) = "" Then
                    tbxSearchInputText.Text = CStr(TabModuleSettings("SearchInputText"))
                End If
                If Not CStr(TabModuleSettings("IndexAnalyzer")) = "" Then
                    ddlAnalyzer.SelectedValue = CStr(TabModuleSettings("IndexAnalyzer"))
                End If

                ' The serial and key are portal settings rather than tab-module settings, so every
                ' instance of the module in the portal shares them.
                txtSerial.Text = DotNetNuke.Entities.Portals.PortalController.GetPortalSetting("psSiteSearchSerial", PortalId, String.Empty)

                txtKey.Text = DotNetNuke.Entities.Portals.PortalController.GetPortalSetting("psSiteSearchKey", PortalId, String.Empty)

                ' Each LicenseValidation is given the same Name before use, here and in the three
                ' licence handlers below.
                Dim licenseMgr As New LicenseValidation
                licenseMgr.Name = "psSiteSearchv4"
                litLicensingSummary.Text = licenseMgr.getLicenseSummary

            End If
        Catch ex As Exception
            Exceptions.ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the current portal's sites and binds them to the list. The function itself returns
    ''' Nothing, so callers use it only for the binding.
    ''' </summary>
    Protected Function LoadSiteURLs() As List(Of psSiteSearchInfo)

        Dim objpsSiteSearchControllers As New psSiteSearchController
        Dim listpsSiteSearches As List(Of psSiteSearchInfo) = objpsSiteSearchControllers.GetpsSiteSearchesByPortalID(PortalId)
        PopulateSitesList(listpsSiteSearches)
        Return Nothing
    End Function

    ''' <summary>
    ''' DataBind replaces the list items and their selection, so SelectSites must run afterwards to
    ''' reapply the stored choices. Item text is each site's URL and item value is its SitePKID.
    ''' </summary>
    Protected Sub PopulateSitesList(ByVal colSites As Generic.List(Of psSiteSearchInfo))
        lbxSites.DataSource = colSites
        lbxSites.DataTextField = "URL"
        lbxSites.DataValueField = "SitePKID"
        lbxSites.DataBind()
        SelectSites()
    End Sub

    Protected Sub SelectSites()
        ' The selection always comes from the saved setting, not from what is currently selected
        ' on the form. For example, "3,7" splits into "3" and "7". An empty setting splits into
        ' one empty string, which matches only an item whose value is "".
        Dim SelectedIDs() As String = Split((CStr(TabModuleSettings("SiteURLID"))), ",")
        ' Any exception while marking items is swallowed, leaving whatever was selected up to that
        ' point.
        Try
            If (IsArray(SelectedIDs)) Then
                ' Compares every stored ID with every list item. A stored ID that is not in the
                ' list is skipped, and a duplicate ID just selects the same item again.
                For iSelectedID As Integer = 0 To SelectedIDs.Length - 1
                    For iListBxItems As Integer = 0 To lbxSites.Items.Count - 1
                        If lbxSites.Items(iListBxItems).Value = SelectedIDs(iSelectedID) Then
                            lbxSites.Items(iListBxItems).Selected = True
                        End If
                    Next
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' UpdateSettings saves the modified settings to the Database
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Sub UpdateSettings()
        ' Every field is written unconditionally and as typed; numeric text boxes are not parsed
        ' here. LoadSettings' TryParse checks later ignore non-integer values for URLLength,
        ' DescriptionLength and MaxFragments.
        Try
            Dim objModules As New Entities.Modules.ModuleController

            objModules.UpdateTabModuleSetting(TabModuleId, "ModuleView", ddlModuleView.SelectedValue)

            Dim lstSites As String = ""
            ' Builds the comma-separated SitePKID list in list order. For example, selecting items
            ' with values 3 and 7 gives "3,7,", and the trailing comma is then trimmed to "3,7".
            ' With nothing selected, the empty string is stored.
            For Each liItem As ListItem In lbxSites.Items
                If liItem.Selected = True Then
                    lstSites = lstSites & liItem.Value & ","
                End If
            Next
            If lstSites.EndsWith(",") Then
                lstSites = Left(lstSites, lstSites.Length - 1)
            End If
            objModules.UpdateTabModuleSetting(TabModuleId, "SiteURLID", lstSites)

            Dim txtContent As DotNetNuke.UI.UserControls.UrlControl
            txtContent = ctlResultsPage
            objModules.UpdateTabModuleSetting(TabModuleId, "SearchControlPage", txtContent.Url)

            objModules.UpdateTabModuleSetting(TabModuleId, "FilterByRole", CStr(cbxFilterByRol.Checked))

            objModules.UpdateTabModuleSetting(TabModuleId, "ShowDescription", CStr(cbxShowDescription.Checked))

            objModules.UpdateTabModuleSetting(TabModuleId, "URLLength", tbxMaxURLLength.Text)

            objModules.UpdateTabModuleSetting(TabModuleId, "ResultsPerPage", tbxResultsPerPage.Text)

            objModules.UpdateTabModuleSetting(TabModuleId, "MaxResults", tbxMaxResults.Text)

            objModules.UpdateTabModuleSetting(TabModuleId, "QueryOperator", ddlQueryOperator.SelectedValue)

            objModules.UpdateTabModuleSetting(TabModuleId, "OpenFilesInNewWindow", CStr(cbxOpenFilesNewWindow.Checked))
            objModules.UpdateTabModuleSetting(TabModuleId, "ShowLinkIcons", CStr(cbxShowLinkIcons.Checked))

            objModules.UpdateTabModuleSetting(TabModuleId, "EnableFacetedSearch", CStr(cbxEnableFacetedSearch.Checked))
            objModules.UpdateTabModuleSetting(TabModuleId, "RecordQueries", CStr(cbxRecordUserQueries.Checked))
            objModules.UpdateTabModuleSetting(TabModuleId, "ShowURL", CStr(cbxShowURL.Checked))
            ' ShowAllSites is saved next to SiteURLID, so on the next load the list can be rebound
            ' from all portals before the IDs are marked.
            objModules.UpdateTabModuleSetting(TabModuleId, "ShowAllSites", CStr(cbxShowAllSites.Checked))

            objModules.UpdateTabModuleSetting(TabModuleId, "DefaultSearchType", ddlDefaultQueryType.SelectedValue)
            objModules.UpdateTabModuleSetting(TabModuleId, "FuzzyMinSimilarity", ddlFuzzyMinSimilarity.SelectedValue)
            objModules.UpdateTabModuleSetting(TabModuleId, "FuzzyPrefixLength", tbxFuzzyPrefixLength.Text)
            objModules.UpdateTabModuleSetting(TabModuleId, "PreserveOrigURL", CStr(cbxPreserveOrigURL2.Checked))

            objModules.UpdateTabModuleSetting(TabModuleId, "DescriptionLength", tbxDescriptionLength.Text)

            objModules.UpdateTabModuleSetting(TabModuleId, "TitleReplace", tbxTitleReplace.Text)

            objModules.UpdateTabModuleSetting(TabModuleId, "HideSearchResultsForEmptyQuery", CStr(cbxHideSearchResultsForEmptyQuery.Checked))

            objModules.UpdateTabModuleSetting(TabModuleId, "MaxFragments", tbxDescriptionFragments.Text)

            objModules.UpdateTabModuleSetting(TabModuleId, "SearchButtonType", rbtSubmitBtnType.SelectedValue)

            Dim txtImageContent As DotNetNuke.UI.UserControls.UrlControl
            txtImageContent = ctlButtonFile
            objModules.UpdateTabModuleSetting(TabModuleId, "SearchButtonImageURL", txtImageContent.Url)

            objModules.UpdateTabModuleSetting(TabModuleId, "LinkButtonText", txtSubmitText.Text)
            objModules.UpdateTabModuleSetting(TabModuleId, "SearchButtonCss", tbxSubmitBtnCss.Text)

            objModules.UpdateTabModuleSetting(TabModuleId, "SearchInputText", tbxSearchInputText.Text)
            objModules.UpdateTabModuleSetting(TabModuleId, "IndexAnalyzer", ddlAnalyzer.SelectedValue)

            Dim objModuleInfo As Entities.Modules.ModuleInfo = objModules.GetModuleByDefinition(PortalId, "psSiteSearch")
            Dim iModuleId As Integer = objModuleInfo.ModuleID

            ' The serial and key text boxes are written to the portal settings before
            ' ValidateSerial runs.
            DotNetNuke.Entities.Portals.PortalController.UpdatePortalSetting(PortalId, "psSiteSearchSerial", txtSerial.Text)
            DotNetNuke.Entities.Portals.PortalController.UpdatePortalSetting(PortalId, "psSiteSearchKey", txtKey.Text)

            ' Refreshes the key box and the licensing summary from the serial just saved.
            ValidateSerial()
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

    Public Sub ValidateSerialOnClick(sender As Object, e As EventArgs)
        ValidateSerial()
    End Sub

    ''' <summary>
    ''' Validates the serial in txtSerial. On success, the key the call produces replaces the text
    ''' in txtKey; on failure, txtKey is left as it was. The summary is refreshed in either case.
    ''' Nothing is persisted here.
    ''' </summary>
    Sub ValidateSerial()
        Dim key As String = String.Empty
        Dim validate As LicenseValidation = New LicenseValidation

        validate.Name = "psSiteSearchv4"
        validate.Serial = txtSerial.Text
        If validate.ValidateSerial(key) = True Then
            txtKey.Text = key
        End If

        litLicensingSummary.Text = validate.getLicenseSummary
    End Sub

    ''' <summary>
    ''' Only when deactivation succeeds are both boxes cleared and the now-empty serial and key
    ''' written to the portal settings. On failure the form, the stored values and the summary are
    ''' left unchanged.
    ''' </summary>
    Sub DeactivateLicense(sender As Object, e As EventArgs)

        Dim key As String = String.Empty
        Dim validate As LicenseValidation = New LicenseValidation

        validate.Name = "psSiteSearchv4"
        If validate.DeactivateLicense() Then
            txtKey.Text = ""
            txtSerial.Text = ""
            Dim objModules As New Entities.Modules.ModuleController
            DotNetNuke.Entities.Portals.PortalController.UpdatePortalSetting(PortalId, "psSiteSearchSerial", txtSerial.Text)
            DotNetNuke.Entities.Portals.PortalController.UpdatePortalSetting(PortalId, "psSiteSearchKey", txtKey.Text)
            litLicensingSummary.Text = validate.getLicenseSummary
        End If

    End Sub

    ''' <summary>
    ''' Puts the evaluation licence code into txtSerial when one is obtained. It is neither
    ''' validated nor saved until ValidateSerial or UpdateSettings runs.
    ''' </summary>
    Sub GetEval(sender As Object, e As EventArgs)

        Dim key As String = String.Empty
        Dim validate As LicenseValidation = New LicenseValidation

        validate.Name = "psSiteSearchv4"
        Dim license As CryptoLicenseCustom = New CryptoLicenseCustom
        If validate.GetEvaluationLicense(license) Then
            txtSerial.Text = license.LicenseCode
        End If

    End Sub

    ''' <summary>
    ''' The two fuzzy-search fields are visible exactly when the selected default search type is
    ''' "FUZZY", and hidden for any other value.
    ''' </summary>
    Protected Sub ddlDefaultQueryType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlDefaultQueryType.SelectedIndexChanged
        If ddlDefaultQueryType.SelectedValue = "FUZZY" Then
            FuzzyFuzzyMinSimilarity.Visible = True
            FuzzyPrefixLength.Visible = True
        Else
            FuzzyFuzzyMinSimilarity.Visible = False
            FuzzyPrefixLength.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the site list from every portal when checked, or from the current portal otherwise.
    ''' PopulateSitesList then reselects from the saved SiteURLID, so any selection made since the
    ''' last save is replaced. LoadSettings also calls this directly to restore the all-sites list.
    ''' </summary>
    Protected Sub cbxShowAllSites_CheckedChanged(sender As Object, e As EventArgs) Handles cbxShowAllSites.CheckedChanged
        Dim objpsSiteSearchControllers As New psSiteSearchController
        Dim listpsSiteSearches As List(Of psSiteSearchInfo)
        If cbxShowAllSites.Checked = True Then
            listpsSiteSearches = objpsSiteSearchControllers.GetpsSiteSearchesAll
        Else
            listpsSiteSearches = objpsSiteSearchControllers.GetpsSiteSearchesByPortalID(PortalId)
        End If


        PopulateSitesList(listpsSiteSearches)

    End Sub

    ''' <summary>
    ''' Both sub-fields are hidden first, so at most one of them, the one matching the chosen button
    ''' type, is visible afterwards.
    ''' </summary>
    Protected Sub rbtSubmitBtnType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rbtSubmitBtnType.SelectedIndexChanged
        ImageBtnURL.Visible = False
        submitBtnText.Visible = False
        If rbtSubmitBtnType.SelectedValue = "ImageButton" Then
            ImageBtnURL.Visible = True
        End If
        If rbtSubmitBtnType.SelectedValue = "LinkButton" Then
            submitBtnText.Visible = True
        End If
    End Sub
End Class
