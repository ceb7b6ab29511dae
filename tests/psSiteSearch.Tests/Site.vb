Imports DotNetNuke.Host

''' <summary>The C# tests' client of the running host (SITE_URL), with the psSiteSearch module's helpers.</summary>
Public Class Site
    Inherits GaldeNoModules.Tests.Site

    ''' <summary>The psSiteSearch module on the page "Search Results": TabID, ModuleID, TabModuleID.</summary>
    Public Shared Function ResultsModule() As (TabId As Integer, ModuleId As Integer, TabModuleId As Integer)
        Dim r = HostDb.Query("SELECT tm.TabID, tm.ModuleID, tm.TabModuleID FROM TabModules tm JOIN Tabs t ON t.TabID = tm.TabID WHERE t.TabName = 'Search Results'")(0)
        Return (CInt(r("TabID")), CInt(r("ModuleID")), CInt(r("TabModuleID")))
    End Function

    Public Shared Sub SetSetting(ByVal tabModuleId As Integer, ByVal name As String, ByVal value As String)
        HostDb.Execute("REPLACE INTO TabModuleSettings (TabModuleID, SettingName, SettingValue) VALUES (@0, @1, @2)", tabModuleId, name, value)
    End Sub
End Class
