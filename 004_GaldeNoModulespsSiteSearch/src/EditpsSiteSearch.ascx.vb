' Edits the module's single stored record, a URL and a spidering flag, and removes it on request.
' Page_Load first shows one panel according to the ModuleView setting, then checks whether item 1
' exists and records that in ItemId. On the first request it fills the form, or hides delete and
' audit when there is no record yet. The save and delete handlers rely on ItemId having been set
' by Page_Load earlier in the same request. Save reuses the stored record when there is one,
' overwrites the edited fields, then adds or updates it. Save and delete both redirect back to the
' edit view.
Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Security
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization


Partial Class EditpsSiteSearch
    Inherits Entities.Modules.PortalModuleBase

#Region " Private Members "

    ''' <summary>
    ''' Stays Null.NullInteger unless Page_Load finds item 1, so it decides three things: add versus
    ''' update in cmdUpdate_Click, whether delete runs, and whether delete and audit are shown.
    ''' </summary>
    Private ItemId As Integer = Null.NullInteger

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Dim View As Integer = 0

            ' When the setting is missing or not numeric, TryParse fails and no panel is made
            ' visible here; a number outside DisplayFmt also matches no case.
            If Integer.TryParse(Settings.Item("ModuleView"), View) Then

                Select Case CType(View, DisplayFmt)
                    Case DisplayFmt.Administration
                        pnlAdmin.Visible = True
                    Case DisplayFmt.SearchControlOnly
                        pnlSearchControl.Visible = True
                    Case DisplayFmt.SearchResultsOnly
                        pnlSearchResults.Visible = True
                End Select

            End If

            ' The module keeps one record, item 1. ItemId stays null until it is stored, so the
            ' Null.IsNull checks below take the new-item path and the first save adds it.
            If (New psSiteSearchController).GetpsSiteSearch(ModuleId, 1) IsNot Nothing Then ItemId = 1

            ' If the page is being requested the first time, determine if an 
            ' item id is specified to edit
            If Not Page.IsPostBack Then

                ' The confirm result is returned from the click, so declining cancels the postback
                ' and cmdDelete_Click never runs.
                cmdDelete.Attributes.Add("onClick", "javascript:return confirm('" & Localization.GetString("DeleteItem") & "');")

                ' check if an item id is passed from the calling page, only then Update item
                If Not Null.IsNull(ItemId) Then
                    ' The record is read a second time here because the lookup above only set
                    ' ItemId.
                    Dim objpsSiteSearch = (New psSiteSearchController).GetpsSiteSearch(ModuleId, ItemId)

                    ' populate all field values
                    If Not objpsSiteSearch Is Nothing Then
                        tbxURL.Text = objpsSiteSearch.URL
                        ' The flag is stored as an integer: only 1 ticks the box, and any other
                        ' value leaves it clear.
                        cbxEnableSpidering.Checked = (objpsSiteSearch.EnableSpidering = 1)

                        ctlAudit.CreatedByUser = objpsSiteSearch.CreatedByUserName
                        ctlAudit.CreatedDate = objpsSiteSearch.CreatedDate.ToString
                    Else
                        ' The record disappeared between the two reads; passing True ends the
                        ' response at once.
                        Response.Redirect(NavigateURL(), True)

                    End If
                Else
                    ' No stored record yet, so there is nothing to delete and no creation details
                    ' to show.
                    cmdDelete.Visible = False
                    ctlAudit.Visible = False
                End If
            End If

        Catch exc As Exception
            ' Hands the error to the platform, which shows a module error instead of failing the
            ' whole page.
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

#Region " Event Handlers "

    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click

        Try
            ' Leaves the edit screen without saving and goes back to the page's default view.
            Response.Redirect(NavigateURL(), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click

        Try
            Dim objpsSiteSearchController As New psSiteSearchController
            ' The stored record keeps the fields this screen does not show.
            Dim objpsSiteSearch As psSiteSearchInfo = If(objpsSiteSearchController.GetpsSiteSearch(ModuleId, 1), New psSiteSearchInfo)

            objpsSiteSearch.ModuleId = ModuleId
            ' Always 1, matching the one-record rule used by the lookups in Page_Load.
            objpsSiteSearch.ItemId = 1
            objpsSiteSearch.PortalId = PortalId

            objpsSiteSearch.URL = tbxURL.Text
            ' IIf returns an Object, so CInt turns the result back into the 1 or 0 stored for the
            ' flag.
            objpsSiteSearch.EnableSpidering = CInt(IIf(cbxEnableSpidering.Checked, 1, 0))

            ' Set on every save, updates included, so the audit shows whoever saved last.
            objpsSiteSearch.CreatedByUser = UserId

            ' ItemId was filled by Page_Load during this request, which runs before the button's
            ' click event.
            If Null.IsNull(ItemId) Then
                objpsSiteSearchController.AddpsSiteSearch(objpsSiteSearch)
            Else
                objpsSiteSearchController.UpdatepsSiteSearch(objpsSiteSearch)
            End If

            ' Reloading the edit view lets Page_Load read the new state, for example showing
            ' Delete after the first add.
            Response.Redirect(EditUrl("EditItem"))
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click

        Try
            ' With no stored record, nothing is deleted, but the page still redirects.
            If Not Null.IsNull(ItemId) Then
                Dim objpsSiteSearchController As New psSiteSearchController

                objpsSiteSearchController.DeletepsSiteSearch(ModuleId, ItemId)


            End If

            Response.Redirect(EditUrl("EditItem"))

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

#End Region

End Class
