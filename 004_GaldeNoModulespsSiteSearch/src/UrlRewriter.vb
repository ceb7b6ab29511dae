' Translates an incoming request URI into an internal DotNetNuke Default.aspx URL. RewriteUrl
' first tries the configured rewriter rules in order. The first rule whose pattern matches the URL
' without its query builds the result, and segments from its second capture group plus the
' original query parameters are added as query pairs. When no rule matches, growing prefixes of
' host and path are matched against portal aliases. The rest of the path is then resolved to a tab
' ID, optionally after a locale segment is stripped, or to a register, terms, privacy or login
' control, or to a tab with the same path. Anything left unresolved returns the original absolute
' URI, and UsePortNumber decides whether a non-standard port stays in the path used for the alias
' lookup.
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Common
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Tabs
Imports DotNetNuke.Common.Utilities

Public Class UrlRewriter
    Inherits PortalModuleBase

    Public Function RewriteUrl(ByVal oUri As System.Uri, ByVal strHomeTabPath As String) As String

        Dim strOriginalUrl As String
        strOriginalUrl = oUri.AbsoluteUri

        Dim strRoot As String = ""
        Dim strFriendlyUrl As String = ""
        Dim strDestinationUrl As String = ""
        Dim strQuerystring As String = ""
        Dim strHost As String = ""
        Dim strPortalAlias As String = ""

        'Get the root url and query details
        strRoot = oUri.Scheme & "://" & oUri.Host & If(oUri.IsDefaultPort, "", ":" & oUri.Port.ToString) & DotNetNuke.Common.Globals.ApplicationPath

        If (oUri.Query <> "") Then
            strQuerystring = oUri.Query.TrimStart("?"c)
            ' Replace removes every occurrence of the query text, including its leading "?", so
            ' the rule patterns are matched against scheme, host and path only.
            strOriginalUrl = strOriginalUrl.Replace(oUri.Query, "")
        End If

        'Now we have the original url we can try and match it to the expression in the config
        'since we are looking at regex, we can not use IndexOf on the original url
        Dim ruleIndex As Integer = -1
        ' Rules are tried in configuration order, and the loop stops at the first rule that
        ' matches, so an earlier rule shadows any later one matching the same URL.
        Dim urlRewriterRules As RewriterRuleCollection = RewriterConfiguration.GetConfig().Rules
        For i As Integer = 0 To urlRewriterRules.Count - 1
            'Try looking for an exact match
            Dim oRegEx As New System.Text.RegularExpressions.Regex(("^" & RewriterUtils.ResolveUrl(strRoot, urlRewriterRules(i).LookFor) & "$"), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If (oRegEx.IsMatch(strOriginalUrl)) Then
                strFriendlyUrl = RewriterUtils.ResolveUrl(strRoot, oRegEx.Replace(strOriginalUrl, urlRewriterRules(i).SendTo))
                ' Capture group 2 carries the extra path segments. A pattern with fewer groups
                ' yields an empty value here, so no parameters are added.
                Dim vals As String = oRegEx.Match(strOriginalUrl).Groups.Item(2).Value
                If vals.Trim.Length > 0 Then
                    Dim arr As String() = vals.Replace("\", "/").Split("/"c)
                    ' Index 0 is skipped because it holds the text before the group's first slash.
                    ' For example, "/tabid/36/ctl/Edit" splits into "", "tabid", "36", "ctl",
                    ' "Edit", and appends "?tabid=36&ctl=Edit".
                    For j As Integer = 1 To arr.Length - 1
                        'ignore the aspx bit
                        If arr(j).ToLower.IndexOf(".aspx") = -1 Then
                            Dim queryVarName As String = arr(j).Trim()
                            'we need to check to see whether the original URL contained the parameters
                            If queryVarName.Length > 0 AndAlso (Not strFriendlyUrl.ToLower.IndexOf("?" & queryVarName.ToLower & "=") <> -1) AndAlso (Not strFriendlyUrl.ToLower.IndexOf("&" & queryVarName.ToLower & "=") <> -1) Then
                                'add the variable name
                                strFriendlyUrl &= If(strFriendlyUrl.IndexOf("?") <> -1, "&", "?") & queryVarName
                                'add the parameter
                                Dim queryVarValue As String = ""
                                If j < arr.Length - 1 Then
                                    ' Advancing the loop variable consumes the following segment
                                    ' as the value, so the next pass starts at the next name. A
                                    ' name in the last segment is appended without "=value".
                                    j += 1
                                    'just double check to ensure there is value present
                                    'and that it isnt just another parameter name
                                    If arr(j).Trim <> "" Then
                                        queryVarValue = arr(j).Trim
                                    End If
                                End If

                                If queryVarValue.Length > 0 Then
                                    strFriendlyUrl &= "=" & queryVarValue
                                End If
                            End If
                        End If
                    Next
                End If

                ruleIndex = i
                Exit For
            End If
        Next

        'no point in doing 2 iterations of the for loop
        'just check the querystring parameter now
        If (strQuerystring <> "") Then
            ' Each original query pair is appended unless SendTo already set that name. A pair
            ' without "=" is compared using its whole text as the name.
            For Each strVar As String In strQuerystring.Split("&"c)
                Dim queryVarName As String = strVar
                If queryVarName.IndexOf("=") <> -1 Then
                    queryVarName = queryVarName.Substring(0, queryVarName.IndexOf("="))
                End If
                If (Not strFriendlyUrl.ToLower.IndexOf("?" & queryVarName.ToLower & "=") <> -1) AndAlso (Not strFriendlyUrl.ToLower.IndexOf("&" & queryVarName.ToLower & "=") <> -1) Then
                    If strFriendlyUrl.IndexOf("?") <> -1 Then
                        strFriendlyUrl &= "&" & strVar
                    Else
                        strFriendlyUrl &= "?" & strVar
                    End If
                End If
            Next
        End If

        'If we found no match, work from the original path
        If (ruleIndex = -1) Then
            Dim strOriginalPath As String
            ' The port is dropped when UsePortNumber is off, or for http on 80 or https on 443.
            ' With the setting on, http on 8080 gives "host:8080/path".
            If (Not UsePortNumber()) OrElse ((oUri.Port = 80 OrElse oUri.Scheme = "https") AndAlso (oUri.Port = 443 OrElse oUri.Scheme <> "https")) Then
                strOriginalPath = oUri.Host & oUri.LocalPath
            Else
                strOriginalPath = oUri.Host & ":" & oUri.Port.ToString & oUri.LocalPath
            End If
            strDestinationUrl = strOriginalPath
        Else
            ' A SendTo starting with "~" is application-relative, so the built URL is resolved
            ' against the root once more before it is returned.
            If urlRewriterRules(ruleIndex).SendTo.StartsWith("~") Then
                Return RewriterUtils.ResolveUrl(strRoot, strFriendlyUrl)
            Else
                Return strFriendlyUrl
            End If
        End If

        'so if we are here, we now have the original path, stored in strDestinationUrl
        'that we know exists as a tab (seeing as it has been rewritten into a tab by a user)
        'this tab, may be stored in a child portal however, and we must determine whether this
        'is so and set the portal alias id correctly.

        'First, we need to build up a path we can match to an alias, we will iterate
        'through strDestinationUrl until we get a match and then start looking at tabs.

        Dim arrPathParts() As String = strDestinationUrl.Split("/"c)

        'firstpart will attempt to hold the domain/folder details to
        'match to a portal alias
        Dim strFirstPart As String = ""

        'secondpart will attempt to hold the querystring details
        Dim strSecondPart As String = ""

        If arrPathParts.Length > 0 Then
            ' Prefixes grow one segment at a time. For "host/child/page.aspx", the lookups try
            ' "host", then "host/child", then "host/child/page.aspx", until one of them is a
            ' portal alias.
            For Each strPart As String In arrPathParts
                If (strFirstPart = "") Then
                    strFirstPart = strPart
                Else
                    strFirstPart &= "/" + strPart
                End If

                Dim objPortalAlias As PortalAliasInfo
                objPortalAlias = DotNetNuke.Framework.ServiceLocator(Of IPortalAliasController, PortalAliasController).Instance.GetPortalAlias(strFirstPart)
                If objPortalAlias IsNot Nothing Then
                    Dim intPortalID As Integer = objPortalAlias.PortalID
                    Dim strFullPart As String = strDestinationUrl
                    ' Whatever follows the matched alias is the tab path. A bare "/" or "/.aspx"
                    ' means the portal root, so the home tab path is used with "//" collapsed to
                    ' "/".
                    If strFullPart.StartsWith(strFirstPart) Then
                        strFullPart = strDestinationUrl.Remove(0, strFirstPart.Length)
                        If strFullPart.Replace(".aspx", "") = "/" Then
                            strFullPart = strHomeTabPath.Replace("//", "/")
                        End If
                    End If

                    ' The comparison is with the lowercase "/default.aspx", and a match returns
                    ' the request unchanged.
                    If strFullPart = "/" & ("Default.aspx").ToLower Then
                        Return oUri.AbsoluteUri
                    End If

                    Dim LanguageCode As String = String.Empty

                    Dim Locales As System.Collections.Generic.Dictionary(Of String, DotNetNuke.Services.Localization.Locale) = DotNetNuke.ComponentModel.ComponentBase(Of DotNetNuke.Services.Localization.ILocaleController, DotNetNuke.Services.Localization.LocaleController).Instance.GetLocales(intPortalID)
                    ' Locale segments are looked for only when the portal has more than one
                    ' locale. Only path segments of exactly five characters, such as "en-us", are
                    ' compared with the locale keys.
                    If Locales.Count > 1 Then
                        For Each sItems As String In oUri.AbsolutePath.Split("/"c)
                            Select Case sItems.Length
                                Case 5
                                    For Each Key As String In Locales.Keys
                                        If Key.ToLower.Equals(sItems.ToLower) Then
                                            LanguageCode = Locales.Item(Key).Code
                                            strFullPart = strFullPart.Replace("/" & sItems, "")
                                            ' The jump leaves the key loop only, so scanning
                                            ' resumes with the next segment, and a later
                                            ' five-character match can replace the code already
                                            ' found.
                                            GoTo FoundCode
                                        End If
                                    Next
                            End Select
FoundCode:
                        Next
                    End If
                    Dim TC As New DotNetNuke.Entities.Tabs.TabController
                    Dim TCType As Type = TC.GetType
                    Dim _Tabid As Integer
                    ' The path is put into tab-path form. For example, "/about-us/team.aspx"
                    ' becomes "//aboutus//team", looked up for the found language.
                    _Tabid = DotNetNuke.Entities.Tabs.TabController.GetTabByTabPath(intPortalID, strFullPart.Replace("/", "//").Replace(".aspx", "").Replace("-", ""), LanguageCode)
                    If _Tabid = Null.NullInteger And LanguageCode.Length > 0 Then
                        ' When the localized lookup fails, the same static method is called
                        ' through reflection with a null culture. Hyphens are kept this time, so
                        ' "//about-us//team" is also tried.
                        _Tabid = CInt(TCType.InvokeMember("GetTabByTabPath", System.Reflection.BindingFlags.InvokeMethod Or System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public, Type.DefaultBinder, Nothing, New Object() {intPortalID, strFullPart.Replace("/", "//").Replace(".aspx", ""), Null.NullString}))
                    End If
                    ' Both 0 and Null.NullInteger count as no tab found. Only a real tab ID
                    ' returns, with the original query carried over.
                    If _Tabid <> 0 And _Tabid <> Null.NullInteger Then
                        If oUri.Query <> "" Then
                            Return strRoot & "/Default.aspx?TabID=" & _Tabid.ToString & "&" & oUri.Query.TrimStart("?"c)
                        Else
                            Return strRoot & "/Default.aspx?TabID=" & _Tabid.ToString
                        End If
                    End If

                    'check if the rewritten url was to an "other" page
                    'ie register,terms, privacy etc
                    strFullPart = strFullPart.ToLower
                    ' The path is cut at "?" so the fixed page names below compare against the
                    ' path alone.
                    If strFullPart.IndexOf("?"c) <> -1 Then
                        strFullPart = strFullPart.Substring(0, strFullPart.IndexOf("?"c))
                    End If

                    Select Case strFullPart
                        Case "/" & ("register.aspx")
                            If oUri.Query <> "" Then
                                Return strRoot & "/Default.aspx?portalid=" & intPortalID.ToString & "&ctl=Register&" & oUri.Query.TrimStart("?"c)
                            Else
                                Return strRoot & "/Default.aspx?portalid=" & intPortalID.ToString & "&ctl=Register"
                            End If
                        Case "/" & ("terms.aspx")
                            If oUri.Query <> "" Then
                                Return strRoot & "/Default.aspx?portalid=" & intPortalID.ToString & "&ctl=Terms&" & oUri.Query.TrimStart("?"c)
                            Else
                                Return strRoot & "/Default.aspx?portalid=" & intPortalID.ToString & "&ctl=Terms"
                            End If
                        Case "/" & ("privacy.aspx")
                            If oUri.Query <> "" Then
                                Return strRoot & "/Default.aspx?portalid=" & intPortalID.ToString & "&ctl=Privacy&" & oUri.Query.TrimStart("?"c)
                            Else
                                Return strRoot & "/Default.aspx?portalid=" & intPortalID.ToString & "&ctl=Privacy"
                            End If
                        Case "/" & ("login.aspx")
                            Dim objPortal As New PortalController
                            Dim objPortalInfo As PortalInfo = objPortal.GetPortal(intPortalID)
                            ' A portal with a login tab set (ID above 0) goes to that tab.
                            ' Otherwise the request falls through to the generic login control.
                            If objPortalInfo.LoginTabId > 0 Then
                                If oUri.Query <> "" Then
                                    Return strRoot & "/Default.aspx?TabID=" & objPortalInfo.LoginTabId.ToString & "&" & oUri.Query.TrimStart("?"c)
                                Else
                                    Return strRoot & "/Default.aspx?TabID=" & objPortalInfo.LoginTabId.ToString
                                End If
                            End If

                            If oUri.Query <> "" Then
                                Return strRoot & "/Default.aspx?portalid=" & intPortalID.ToString & "&ctl=login&" & oUri.Query.TrimStart("?"c)
                            Else
                                Return strRoot & "/Default.aspx?portalid=" & intPortalID.ToString & "&ctl=login"
                            End If
                        Case Else
                            If Not objPortalAlias Is Nothing Then
                                strFullPart = strFullPart.Replace("/", "//").Replace(".aspx", "")
                                Dim objTC As New TabController
                                Dim colTabs As List(Of TabInfo)
                                ' A path under "//host" is matched against host-level tabs, looked
                                ' up with a null portal ID, instead of the portal's own tabs.
                                If strFullPart.StartsWith("//host") Then
                                    colTabs = TabController.GetPortalTabs(Null.NullInteger, 0, False, True)
                                Else
                                    colTabs = TabController.GetPortalTabs(intPortalID, 0, False, True)
                                End If

                                For Each objTab As TabInfo In colTabs
                                    ' The first tab that is not deleted and whose lowercased
                                    ' TabPath equals the converted path wins. Unlike the lookup
                                    ' above, hyphens are not removed here.
                                    If Not objTab.IsDeleted And objTab.TabPath.ToLower = strFullPart Then
                                        If oUri.Query <> "" Then
                                            Return strRoot & "/Default.aspx?TabID=" & objTab.TabID.ToString & "&" & oUri.Query.TrimStart("?"c)
                                        Else
                                            Return strRoot & "/Default.aspx?TabID=" & objTab.TabID.ToString
                                        End If
                                    End If
                                Next
                            End If
                    End Select
                End If
            Next
        End If

        ' Reached when no prefix matched an alias, or every aliased prefix failed to resolve, so
        ' the request is left as it came in.
        Return oUri.AbsoluteUri

    End Function

    ''' <summary>
    ''' Defaults to True when the setting is absent. Boolean.Parse accepts only "True" or "False",
    ''' ignoring case and surrounding spaces, and throws a FormatException on any other value.
    ''' </summary>
    Public Shared Function UsePortNumber() As Boolean

        'Get the DNN setting from the config file, basically we need to check if it exists
        'and if it does what is its value
        Dim bolUsePortNumber As Boolean = True

        If (Config.GetSetting("UsePortNumber") IsNot Nothing) Then
            bolUsePortNumber = Boolean.Parse(Config.GetSetting("UsePortNumber"))
        End If

        Return bolUsePortNumber

    End Function

End Class
