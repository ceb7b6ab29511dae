' Adds jQuery, jQuery UI, script and stylesheet references to the head of an ASP.NET page.
' InjectjQueryLibary uses SafeDNNVersion to read the major version of the assembly holding
' DotNetNuke.Common.Globals. That version decides whether it writes its own jQuery script tag or
' asks DNN to register jQuery through reflection. Before adding a tag, the helpers look up the
' control in page.Header by ID, so repeated calls with the same ID add only one tag. The page
' needs a server-side head, since every helper works through page.Header.
Imports System
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Public Class IncludeFunctions

    Friend Shared Sub InjectjQueryLibary(ByVal page As Page, ByVal includejQueryUI As Boolean, ByVal uncompressed As Boolean, ByVal includeNoConflict As Boolean, ByVal blnDoNotLoadJQuery As Boolean, ByVal strLocalLibraryPath As String)

        Dim intMajorVersion, intMinorVersion, intRevisionVersion, intBuildVersion As Integer

        Dim blnLoadLocalJQuery As Boolean = False

        ' Major version 6 or above goes to DNN's own registration. Version 5 or below, or a failed
        ' version read, writes a script tag instead. Setting blnDoNotLoadJQuery also sends control
        ' to DNN's registration rather than skipping jQuery altogether.
        If SafeDNNVersion(intMajorVersion, intMinorVersion, intRevisionVersion, intBuildVersion) = True Then
            ' JQuery moved in DNN 5
            If intMajorVersion > 5 Then
                blnLoadLocalJQuery = False
            Else
                blnLoadLocalJQuery = True
            End If
        Else
            blnLoadLocalJQuery = True
        End If

        If blnLoadLocalJQuery = True And blnDoNotLoadJQuery = False Then

            Dim _jqueryPath As String = Nothing

            ' The uncompressed choice always uses the CDN file and ignores strLocalLibraryPath;
            ' only the minified choice honors a custom path.
            If uncompressed Then
                _jqueryPath = "https://ajax.googleapis.com/ajax/libs/jquery/1/jquery.js"


            Else
                If strLocalLibraryPath <> "" Then
                    ' custom libary path specified
                    _jqueryPath = strLocalLibraryPath
                Else
                    ' default libary path
                    _jqueryPath = "https://ajax.googleapis.com/ajax/libs/jquery/1/jquery.min.js"

                End If

            End If
            'Add JQuery script if it is not present on the page
            If page.Header.FindControl("jquery") Is Nothing Then
                Dim js As New HtmlGenericControl("script")
                js.Attributes.Add("src", _jqueryPath)

                js.Attributes.Add("type", "text/javascript")
                js.ID = "jquery"
                page.Header.Controls.Add(js)

                If includeNoConflict Then
                    Dim jsNoConflict As New HtmlGenericControl("script")
                    jsNoConflict.InnerText = " jQuery.noConflict(); "
                    jsNoConflict.Attributes.Add("type", "text/javascript")
                    page.Header.Controls.Add(jsNoConflict)

                End If
            End If
        Else
            ' use built-in DNN jQuery Register class
            Dim _type As Type = Type.GetType("DotNetNuke.Framework.jQuery, DotNetNuke")
            If _type IsNot Nothing Then
                _type.InvokeMember("RequestRegistration", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.InvokeMethod, Nothing, _type, Nothing)

            End If
        End If

        ' jQuery UI is registered in either branch under the key "jqueryUI", which ClientScript
        ' emits only once per page.
        If includejQueryUI Then
            Dim _jqueryUIPath As String
            If uncompressed Then
                _jqueryUIPath = "https://ajax.googleapis.com/ajax/libs/jqueryui/1.7.2/jquery-ui.js"

            Else
                _jqueryUIPath = "https://ajax.googleapis.com/ajax/libs/jqueryui/1.7.2/jquery-ui.min.js"

            End If
            page.ClientScript.RegisterClientScriptInclude("jqueryUI", _jqueryUIPath)

        End If

    End Sub

    Friend Shared Sub IncludeScriptFile(ByVal page As Page, ByVal id As String, ByVal src As String)

        ' CType throws if a control with this ID already exists but is not an HtmlGenericControl.
        Dim js As HtmlGenericControl = CType(page.Header.FindControl(id), HtmlGenericControl)

        If js Is Nothing Then

            js = New HtmlGenericControl("script")
            js.Attributes.Add("src", src)

            js.Attributes.Add("type", "text/javascript")
            js.ID = id
            page.Header.Controls.Add(js)

        End If

    End Sub

    Public Shared Sub IncludeCSSFile(ByVal page As Page, ByVal id As String, ByVal href As String)

        ' Same lookup-by-ID guard as for scripts, so a second call with an existing ID adds no
        ' second link.
        Dim css As HtmlLink = CType(page.Header.FindControl(id), HtmlLink)

        If css Is Nothing Then

            css = New HtmlLink
            css.Href = href
            css.Attributes.Add("rel", "stylesheet")
            css.Attributes.Add("type", "text/css")
            css.ID = id
            page.Header.Controls.Add(css)

        End If

    End Sub

    ' Robust detection of DNN version
    Friend Shared Function SafeDNNVersion(ByRef major As Integer, ByRef minor As Integer, ByRef revision As Integer, ByRef build As Integer) As Boolean

        ' Returns False, with all four values set to zero, only when the assembly name carries no
        ' version.
        Dim myVersion As Version = System.Reflection.Assembly.GetAssembly(GetType(DotNetNuke.Common.Globals)).GetName().Version

        If myVersion IsNot Nothing Then

            major = myVersion.Major

            minor = myVersion.Minor

            build = myVersion.Build

            revision = myVersion.Revision

            Return True

        Else

            major = 0

            minor = 0

            build = 0

            revision = 0

            Return False

        End If

    End Function

End Class
