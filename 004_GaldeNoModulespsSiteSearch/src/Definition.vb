' Holds module-wide constants and resource file paths: the module's folder, the localisation files
' for module and application shared resources, and the trial banner HTML built by placing a
' warning text inside a styled div.
Imports DotNetNuke.Services.Localization
Public Class Definition

    Const _unlicencedBannerText As String = "<div style='border:solid 2px #CB2027;text-align:center;color:#CB2027;padding:10px;font-weight:bold;background-color: #EEEEEE;'>{0}</div>"
    Const _defaultBannerWarning As String = "This is a trial version of psSiteSearch. To remove this banner, please install and register a licence key. Licences are obtainable from <a href='http://www.vendor.example' target='_new'>http://www.vendor.example</a>."
    Public Const PathOfModule As String = "/DesktopModules/psSiteSearch/"

    Public Shared ReadOnly Property SharedResources() As String
        Get
            Return "~/DesktopModules/psSiteSearch/" & Localization.LocalResourceDirectory & "/SharedResources.resx"
        End Get
    End Property
    Public Shared ReadOnly Property AppSharedResources() As String
        Get
            Return Localization.SharedResourceFile
        End Get
    End Property

    Public Shared ReadOnly Property UnlicencedBannerText() As String
        Get
            ' Formats on every read, putting the default warning into the {0} slot of the banner
            ' template.
            Return String.Format(_unlicencedBannerText, _defaultBannerWarning)
        End Get
    End Property

End Class
