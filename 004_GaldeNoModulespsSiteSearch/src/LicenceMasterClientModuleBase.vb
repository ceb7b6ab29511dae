' Supplies a DotNetNuke portal module base class whose initialization passes straight through to
' PortalModuleBase.
Imports LogicNP.CryptoLicensing
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke
Public Class LicenceMasterClientModuleBase
    Inherits PortalModuleBase

#Region "Private Members"
    Dim strLicenceMessage As String = ""
#End Region

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        ' Calling the base OnInit keeps the standard ASP.NET Init event raised for this control.
        MyBase.OnInit(e)
    End Sub


End Class
