Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports DotNetNuke.Host

''' <summary>A browser-like client of the running host (SITE_URL): cookies kept, WebForms postbacks replayed.</summary>
Public Class Site
    Public Shared ReadOnly Root As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    ''' <summary>The host's site folder (stubs/DnnHost/site), seen from build/bin/psSiteSearch.Tests.</summary>
    Public Shared ReadOnly SiteDir As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(New Uri(GetType(Site).Assembly.CodeBase).LocalPath), "../../../stubs/DnnHost/site"))
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.Timeout = TimeSpan.FromMinutes(5)}
    Public Html As String = ""
    Public Url As String = ""

    Public Function [Get](ByVal pathAndQuery As String) As String
        Return Keep(client.GetAsync(Root & pathAndQuery).Result)
    End Function

    Public Function SignIn(ByVal user As String, ByVal password As String) As Site
        [Get]("/Login.aspx")
        Post(New Dictionary(Of String, String) From {{"txtUsername", user}, {"txtPassword", password}, {"cmdLogin", "Login"}})
        Return Me
    End Function

    ''' <summary>Posts the form back: its inputs (checked boxes only), each list's selected option, then the values (Nothing drops one).</summary>
    Public Function Post(ByVal values As Dictionary(Of String, String), Optional ByVal eventTarget As String = Nothing) As String
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input[^>]*>", RegexOptions.IgnoreCase)
            Dim name As String = Attr(m.Value, "name"), type As String = If(Attr(m.Value, "type"), "text").ToLowerInvariant()
            If name Is Nothing OrElse type = "submit" OrElse type = "image" OrElse ((type = "checkbox" OrElse type = "radio") AndAlso Not m.Value.Contains("checked")) Then Continue For
            form(name) = WebUtility.HtmlDecode(If(Attr(m.Value, "value"), If(type = "checkbox", "on", "")))
        Next
        For Each m As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim chosen As Match = Regex.Match(m.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not chosen.Success AndAlso Not m.Value.Contains("multiple") Then chosen = Regex.Match(m.Groups(2).Value, "<option value=""([^""]*)""")
            If chosen.Success Then form(m.Groups(1).Value) = WebUtility.HtmlDecode(chosen.Groups(1).Value)
        Next
        If eventTarget IsNot Nothing Then form("__EVENTTARGET") = eventTarget
        For Each kv In values
            If kv.Value Is Nothing Then form.Remove(kv.Key) Else form(kv.Key) = kv.Value
        Next
        Dim action As String = If(Attr(Regex.Match(Html, "<form[^>]*>", RegexOptions.IgnoreCase).Value, "action"), Url)
        Return Keep(client.PostAsync(New Uri(New Uri(Url), WebUtility.HtmlDecode(action)), New FormUrlEncodedContent(form)).Result)
    End Function

    Private Function Keep(ByVal r As HttpResponseMessage) As String
        Url = r.RequestMessage.RequestUri.ToString()
        Html = r.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\s" & name & "\s*=\s*""([^""]*)""", RegexOptions.IgnoreCase)
        Return If(m.Success, m.Groups(1).Value, Nothing)
    End Function

    ''' <summary>The psSiteSearch module on the page "Search Results": TabID, ModuleID, TabModuleID.</summary>
    Public Shared Function ResultsModule() As (TabId As Integer, ModuleId As Integer, TabModuleId As Integer)
        Dim r = HostDb.Query("SELECT tm.TabID, tm.ModuleID, tm.TabModuleID FROM TabModules tm JOIN Tabs t ON t.TabID = tm.TabID WHERE t.TabName = 'Search Results'")(0)
        Return (CInt(r("TabID")), CInt(r("ModuleID")), CInt(r("TabModuleID")))
    End Function

    Public Shared Sub SetSetting(ByVal tabModuleId As Integer, ByVal name As String, ByVal value As String)
        HostDb.Execute("REPLACE INTO TabModuleSettings (TabModuleID, SettingName, SettingValue) VALUES (@0, @1, @2)", tabModuleId, name, value)
    End Sub
End Class
