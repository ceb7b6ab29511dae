' Renders a site search box with an image submit button and sends the visitor to a results page
' when they search. On the first load it fills the box from the "Search" query string, makes Enter
' trigger the button, applies default inline styling unless custom CSS is on, and adds prompt text
' that clears on focus. On click, the trimmed text is URL-encoded and the browser is redirected
' either to a portal page found by name or to a literal URL, as RedirectMode decides.
Imports System.Web.UI.WebControls

Partial Public Class SearchObject
    Inherits DotNetNuke.UI.Skins.SkinObjectBase

    Dim _SearchPage As String = "Search Results"
    ''' <summary>
    ''' Compared case-insensitively with "false", so any other value, including an empty one, skips
    ''' the built-in styling.
    ''' </summary>
    Dim _UseCustomCSS As String = "false"
    Dim _SearchBoxText As String = ""
    ''' <summary>
    ''' "tab" (any case) or empty means ResultsPageName is a page name looked up in the current
    ''' portal; any other value treats ResultsPageName as a URL.
    ''' </summary>
    Dim _RedirectMode As String = "tab"
    Dim _SubmitBtnImage As String = "~/DesktopModules/psSiteSearch/images/search-btn.png"

    Public Property ResultsPageName() As String
        Get
            Return _SearchPage
        End Get
        Set(value As String)
            _SearchPage = value
        End Set
    End Property

    Public Property UseCustomCSS() As String
        Get
            Return _UseCustomCSS
        End Get
        Set(value As String)
            _UseCustomCSS = value
        End Set
    End Property

    Public Property SearchBoxText() As String
        Get
            Return _SearchBoxText
        End Get
        Set(value As String)
            _SearchBoxText = value
        End Set
    End Property

    Public Property RedirectMode() As String
        Get
            Return _RedirectMode
        End Get
        Set(value As String)
            _RedirectMode = value
        End Set
    End Property

    Public Property SubmitBtnImage() As String
        Get
            Return _SubmitBtnImage
        End Get
        Set(value As String)
            _SubmitBtnImage = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Setup runs only on the first request, so a postback does not overwrite the text the user
        ' typed.
        If Not Page.IsPostBack Then

            If Not Request.QueryString("Search") Is Nothing Then
                txtSearchSkin.Text = Request.QueryString("Search")
            End If
            ' Key code 13 is Enter.
            DotNetNuke.UI.Utilities.ClientAPI.RegisterKeyCapture(txtSearchSkin, cmdSearch, 13)

            cmdSearch.ImageUrl = SubmitBtnImage

            Dim Fld As TextBox = CType(Me.FindControl("txtSearchSkin"), TextBox)
            If LCase(UseCustomCSS) = "false" Then
                If Not Fld Is Nothing Then
                    Fld.Style.Add("border-right", "#c7cac9 1px solid")
                    Fld.Style.Add("border-top", "#c7cac9 1px solid")
                    Fld.Style.Add("border-left", "#c7cac9 1px solid")
                    Fld.Style.Add("border-bottom", "#c7cac9 1px solid")
                    Fld.Style.Add("width", "150px")
                    Fld.Style.Add("margin-right", "3px")
                    Fld.Style.Add("background-color", "#ffffff")
                    Fld.Style.Add("height", "19px")
                    Fld.Style.Add("padding", "2px 0 0 2px")
                End If
            End If

            ' The prompt text stays in the box until focus, where it is cleared, and comes back on
            ' blur when the box is left empty.
            Fld.Attributes.Add("onfocus", "if(this.value=='" & SearchBoxText & "'){this.value='';}")
            Fld.Attributes.Add("onblur", "if(this.value==''){this.value='" & SearchBoxText & "';}")
            Fld.Attributes.Add("value", SearchBoxText)
        End If
    End Sub

    Protected Sub cmdSearch_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSearch.Click
        PeformSearchRequest(txtSearchSkin.Text.Trim)
    End Sub

    Protected Sub PeformSearchRequest(ByVal searchQuery As String)

        ' For example, "red shoes" gives "&search=red+shoes", while an empty query leaves just
        ' "&search=".
        Dim strURL As String = "&search="
        If Not String.IsNullOrEmpty(searchQuery) Then strURL &= Server.UrlEncode(searchQuery)

        If RedirectMode = "" Or RedirectMode.ToLower = "tab" Then
            Dim tabControl As New DotNetNuke.Entities.Tabs.TabController
            Dim searchResultsTab As DotNetNuke.Entities.Tabs.TabInfo = tabControl.GetTabByName(ResultsPageName, PortalSettings.PortalId)
            Dim searchResultsTabId As Int32 = -1
            If Not searchResultsTab Is Nothing Then
                searchResultsTabId = searchResultsTab.TabID
                If DotNetNuke.Entities.Host.Host.UseFriendlyUrls Then
                    ' Server.UrlEncode turns any "&" in the query into "%26", so Replace changes
                    ' only the leading "&" into "?".
                    Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(searchResultsTabId) & Replace(strURL, "&", "?"))
                Else
                    Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(searchResultsTabId) & strURL)
                End If
            Else
                ' No redirect happens here, so the visitor stays on the current page and only a
                ' log entry is written.
                UtilityFunctions.LogToDNNEventLog("psSiteSearch TabInfo not found.", "PortalID=" & CStr(PortalSettings.PortalId) & ". ResultsPage: " & ResultsPageName)
            End If
        Else
            ' The search parameter is appended with "&" when the URL already has a query string,
            ' and with "?" otherwise.
            If ResultsPageName.Contains("?") = True Then
                Response.Redirect(ResultsPageName & strURL)
            Else
                Response.Redirect(ResultsPageName & Replace(strURL, "&", "?"))
            End If
        End If
    End Sub

End Class
