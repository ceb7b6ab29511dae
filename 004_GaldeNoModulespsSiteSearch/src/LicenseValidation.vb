' Checks, activates, deactivates and summarises this module's licence through the CryptoLicensing
' library, keeping the licence as a file under the current portal's home directory. Each public
' method builds a CryptoLicenseCustom, calls setupLicense to point it at the licence service and
' files, does its work, and disposes it. Validate caches a good result for an hour in the platform
' DataCache, under a key built from Name, so later calls skip the library. ValidateSerial and
' DeactivateLicense clear that key. Name must be set before any call, because it forms both the
' cache key and the file names. CryptoLicenseCustom keeps evaluation data in its own file in the
' same folder.
Imports System.IO
Imports System.Web
Imports DotNetNuke.Common.Utilities
Imports LogicNP.CryptoLicensing

Public Class LicenseValidation
#Region "Private variables"
    Private m_licenseCode As String
    Private m_Serial As String
    ''' <summary>
    ''' Used in the cache key and in the settings and licence file names built in setupLicense.
    ''' </summary>
    Private m_Name As String
#End Region
#Region "Public Properties"

    Public Property licenseCode() As String
        Get
            Return m_licenseCode
        End Get
        Set(ByVal value As String)
            m_licenseCode = value
        End Set
    End Property

    Public Property Serial() As String
        Get
            Return m_Serial
        End Get
        Set(ByVal value As String)
            m_Serial = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The module's own result codes, kept apart from the library's LicenseStatus; Validate maps
    ''' one onto the other.
    ''' </summary>
    Public Enum LicenceStatus
        Valid = 1
        Invalid = 0
        DomainInvalid = 2
        Evaluation = 3
        Expired = 4
    End Enum
    Private Const validationKey As String = "YOUR_LICENSE_VALIDATION_KEY"
    Private Const validationURL As String = "https://licensing.vendor.example/Service.asmx"
    ''' <summary>
    ''' setupLicense appends Name and "_settings.xml" to this value.
    ''' </summary>
    Private Const LicenseServiceSettingsFilePath As String = "%AppDomainAppPath%App_Data\"
    Private RenewLease As New TimeSpan(4, 0, 0, 0, 0)
    ''' <summary>
    ''' How long a good result stays cached, in hours.
    ''' </summary>
    Private Const cacheTimeHours As Int32 = 1

    Public Function Validate(ByRef message As String) As LicenceStatus

        Try

            ' check for a cached version
            ' then no need to instatiate the object and all the marshall work

            Dim cachekey As String = "licenseCheck"
            ' For example, Name "psSiteSearchv4" gives the key "psSiteSearchv4licenseCheck".
            cachekey = Name & cachekey

            ' Any cached entry, including an evaluation message, returns Valid. In that case
            ' message is left exactly as the caller passed it.
            If DataCache.GetCache(cachekey) <> Nothing Then
                Return LicenceStatus.Valid
            End If

            Dim lic As CryptoLicenseCustom = New CryptoLicenseCustom(validationKey)
            Me.setupLicense(lic)

            ' Reads the licence from the file set in setupLicense.
            lic.Load()

            ' When the lease has run out, the code tries to refresh it from the service. Any
            ' failure is swallowed, and the status read below decides the result.
            If lic.LeaseExpires < Now Then
                Try
                    lic.UpdateLicense("")
                    lic.RenewLease()
                    lic.ResetStatus()
                Catch ex As Exception
                End Try
            End If

            message = "valid"
            Select Case lic.Status

                ' Runs for every library status other than Valid.
                Case Is <> LicenseStatus.Valid

                    Dim allowConnectionException As Boolean = False

                    ' did we get an error likely to be connectivity related, then just let it go through ... network error
                    If lic.Status = LicenseStatus.LeaseExpired Then

                        Dim ex As Exception = lic.GetStatusException(lic.Status)

                        Try
                            If TypeOf (ex) Is System.Net.WebException Then

                                ' If the exception carries no response, resp is Nothing, and
                                ' reading StatusCode throws into the inner Catch, leaving
                                ' allowConnectionException False.
                                Dim resp As System.Net.HttpWebResponse = CType(CType(ex, System.Net.WebException).Response, System.Net.HttpWebResponse)

                                Select Case resp.StatusCode
                                    ' These HTTP errors count as the service being unreachable, so
                                    ' an expired lease is accepted rather than the module being
                                    ' disabled.
                                    Case System.Net.HttpStatusCode.InternalServerError,
                                        System.Net.HttpStatusCode.ServiceUnavailable,
                                        System.Net.HttpStatusCode.RequestTimeout,
                                        System.Net.HttpStatusCode.MethodNotAllowed,
                                        System.Net.HttpStatusCode.NotFound
                                        allowConnectionException = True
                                End Select

                            End If

                        Catch ex2 As Exception
                            ' just catching anything
                        End Try

                    End If


                    ''''''''''''''''''''''''''''''''''
                    ' insert a safeguard to prevent issues due to lease expires
                    ''''''''''''''''''''''''''''''''''

                    If allowConnectionException = False Then

                        ''''''''''''''''''''''''''''''''''



                        Select Case lic.Status

                            ' Check for domain check
                            Case LicenseStatus.InvalidDomain
                                ' Not valid for this domain
                                message = ("<strong>Important!</strong> The license does not include the website domain. Please <a href='https://www.vendor.example/my-account/my-new-module-licences?utm_source=psSiteSearchv4_Module&utm_medium=module&utm_campaign=psSiteSearchv4_RegisterLicence' target='_blank'>register the domain</a> and re-validate your license.")
                                lic.Dispose()
                                Return LicenceStatus.DomainInvalid
                            ' All three statuses in this case are reported as Expired.
                            Case LicenseStatus.EvaluationExpired, CType(128, LicenseStatus), LicenseStatus.Expired
                                message = ("<strong>Important!</strong> This module has expired and is disabled until a purchased serial number has been entered, via the Module Settings, and validated.<br/><br/>To obtain a license, please visit our website where you will need to create an account and <a href='http://www.vendor.example/my-account/my-new-module-licences?utm_source=psSiteSearchv4_Module&utm_medium=module&utm_campaign=psSiteSearchv4' target='_blank'>visit the license page</a>.")

                                lic.Dispose()
                                Return LicenceStatus.Expired
                            ' Any other bad status is reported as Invalid.
                            Case Else
                                ' possibly Serial revoked or not enough activations left 
                                message = ("<strong>Important!</strong> This module has not been licensed and is disabled until a valid serial number has been entered via the Module Settings, and validated.<br/><br/>To obtain a license, please visit our website where you will need to create an account and <a href='http://www.vendor.example/my-account/my-new-module-licences?utm_source=psSiteSearchv4_Module&utm_medium=module&utm_campaign=psSiteSearchv4' target='_blank'>visit the license page</a>.")
                                lic.Dispose()
                                Return LicenceStatus.Invalid
                        End Select

                    Else

                        ' This result is not cached, so the next call tries the service again.
                        message = "valid"

                        lic.Dispose()
                        Return LicenceStatus.Valid
                    End If


                Case Else

                    ' The status is valid, but an evaluation licence is still reported separately,
                    ' with its remaining days.
                    If lic.IsEvaluationLicense() Then
                        message = ("<strong>Important!</strong> The module is an evaluation version and has " & lic.RemainingUsageDays.ToString & " days left to run.")
                        ' Once this is cached, Validate returns Valid instead of Evaluation until
                        ' the hour is up.
                        DataCache.SetCache(cachekey, message, Date.Now.AddHours(cacheTimeHours))
                        lic.Dispose()
                        Return LicenceStatus.Evaluation
                    End If

                    DataCache.SetCache(cachekey, message, Date.Now.AddHours(cacheTimeHours))
                    lic.Dispose()
                    Return LicenceStatus.Valid
            End Select


        Catch ex As Exception
            ' Errors from the library, the file system or the portal lookup all end as Invalid,
            ' and nothing is cached.
            ex.Data.Add("License", "License Validate Failure")
            message = "<strong>Important!</strong> License Validate Failure."
            Return LicenceStatus.Invalid
        End Try

    End Function

    ''' <summary>
    ''' Needs Serial to be set first. On success the library's licence code is written to
    ''' licenseKey, and whatever was passed in is ignored.
    ''' </summary>
    Public Function ValidateSerial(ByRef licenseKey As String) As Boolean

        Dim lic As CryptoLicenseCustom = New CryptoLicenseCustom(validationKey)
        Me.setupLicense(lic)

        ' remove any existing keys
        DataCache.RemoveCache(Name & Convert.ToString("licenseCheck"))

        Try

            'Check license code before activating
            Dim validationResult As SerialValidationResult
            validationResult = lic.GetLicenseFromSerial(Serial)
            ' An empty licence code means the serial produced no licence. The stored licence is
            ' removed, and the throw reaches the Catch, which returns False.
            If [String].IsNullOrEmpty(lic.LicenseCode) Then
                lic.Remove()
                lic.Dispose()
                Throw New Exception()
            End If

            'Check if there is a problem with the Serial
            If validationResult <> LogicNP.CryptoLicensing.SerialValidationResult.Success Then
                lic.Dispose()
                Return False
            End If

            'If possible, Activation here
            If lic.Status <> LogicNP.CryptoLicensing.LicenseStatus.Valid Then
                ' The returned exception is not used; only the False result reaches the caller.
                lic.GetStatusException(lic.Status)
                'Exit here.  This serial has been used on the limit number of computers.
                lic.Dispose()
                Return False
            End If

            'Save License Information
            lic.Save()

            ' Passed back through the ByRef argument for the caller to keep.
            licenseKey = lic.LicenseCode

            lic.Dispose()
            Return True


        Catch ex As Exception

            ex.Data.Add("License", "License Validate Failure")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns False and keeps the licence file when Deactivate returns an empty string.
    ''' </summary>
    Public Function DeactivateLicense() As Boolean
        Dim lic As New CryptoLicenseCustom(validationKey)
        Me.setupLicense(lic)

        lic.Load()

        If [String].IsNullOrEmpty(lic.Deactivate()) Then
            lic.Dispose()
            Return False
        End If

        ' The file and the cache entry are removed only after a successful deactivation, so the
        ' next Validate loads no licence.
        lic.Remove()

        DataCache.RemoveCache(Name & Convert.ToString("licenseCheck"))
        lic.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Activate license with evaluation profile
    ''' </summary>
    ''' <param name="lic">license object created and saved here</param>
    ''' <returns></returns>

    Public Function GetEvaluationLicense(ByRef lic As CryptoLicenseCustom) As Boolean

        ' Replaces whatever the caller passed in. The new object is saved only when the named
        ' profile is applied, and it is disposed before returning.
        lic = New CryptoLicenseCustom(validationKey)
        Me.setupLicense(lic)

        If lic.GetLicenseFromProfile("Evaluation 30 days", "") Then
            lic.Save()
            lic.Dispose()
            Return True
        End If

        lic.Dispose()
        Return False
    End Function

    Private Shared Function GetBytes(ByVal str As String) As Byte()
        ' Copies the string's UTF-16 characters as raw bytes, two bytes per character; for
        ' example, "ab" gives 4 bytes.
        Dim bytes As Byte() = New Byte(str.Length * 2 - 1) {}
        Buffer.BlockCopy(str.ToCharArray(), 0, bytes, 0, bytes.Length)
        Return bytes
    End Function

    ''' <summary>
    ''' Must run inside a web request, because it maps the current portal's home directory. With
    ''' Name "psSiteSearchv4", the licence file is psLicensing\psSiteSearchv4.lic under that
    ''' directory, and the folder is created when missing.
    ''' </summary>
    Protected Sub setupLicense(ByRef lic As CryptoLicenseCustom)
        lic.LicenseServiceURL = validationURL
        lic.LicenseServiceSettingsFilePath = LicenseServiceSettingsFilePath + Me.Name + "_settings.xml"

        lic.StorageMode = LogicNP.CryptoLicensing.LicenseStorageMode.File

        Dim filePath As String = HttpContext.Current.Server.MapPath(DotNetNuke.Entities.Portals.PortalController.Instance.GetCurrentPortalSettings().HomeDirectory) & "psLicensing\"
        If Not Directory.Exists(filePath) Then Directory.CreateDirectory(filePath)
        lic.FileStoragePath = filePath & Me.Name + ".lic"

    End Sub

    ''' <summary>
    ''' Builds an HTML block from the stored licence for display; it does not contact the service
    ''' unless Load does.
    ''' </summary>
    Public Function getLicenseSummary() As String

        Dim LicenseSummary As String = String.Empty

        Dim lic As New CryptoLicenseCustom(validationKey)
        Me.setupLicense(lic)

        lic.Load()

        LicenseSummary += "<strong>License details</strong><br />"

        LicenseSummary += "License status: " & lic.Status.ToString() + "<br />"
        LicenseSummary += "Licensed to: " & lic.UserData + "<br />"

        If lic.IsEvaluationLicense() Then
            ' The days line is left out when the count equals Short.MaxValue.
            If lic.RemainingUsageDays <> Short.MaxValue Then
                LicenseSummary += "License evaluation days left: " & CInt(lic.RemainingUsageDays) & "<br />"
            End If
            LicenseSummary += "License exipry date: " & lic.DateExpires & "<br />"
        Else
            LicenseSummary += "License expires: " & lic.DateExpires.ToString + "<br />"
            LicenseSummary += "Lease expires: " & lic.LeaseExpires.ToString + "<br />"
        End If

        If lic.HasAllowedDomains Then
            ' Domains are stored joined by "#"; for example, "a.com#b.com" gives two "Licensed
            ' domain" lines.
            Dim hostnames As String() = lic.AllowedDomains.Split("#"c)
            For Each hostname As String In hostnames
                LicenseSummary += Convert.ToString("Licensed domain: ") + hostname + "<br />"
            Next
        Else
            LicenseSummary += "No domain restrictions<br />"
        End If


        lic.Dispose()

        Return LicenseSummary

    End Function

    ''' <summary>
    ''' Works on a new instance, so this object's Name is not changed by the call.
    ''' </summary>
    Public Function CheckLicense(name As String, ByRef strLicenceMessage As String) As LicenceStatus

        Dim validation As New LicenseValidation
        validation.Name = name

        ' returns the status and sets the licencemessage
        Return validation.Validate(strLicenceMessage)

    End Function
    ''' <summary>
    ''' Checks the licence under the fixed name "psSiteSearchv4". The first Select lists all five
    ''' defined statuses, so its early return of True applies only to values outside the enum.
    ''' </summary>
    Public Function CheckLicense(displayStatus As Boolean, ByRef strLicenceMessage As String, portalModuleBase As DotNetNuke.Entities.Modules.PortalModuleBase) As Boolean
        Dim _licenceStatus As Boolean = False

        Dim status As LicenceStatus = CheckLicense("psSiteSearchv4", strLicenceMessage)

        Select Case status
            Case LicenceStatus.Valid

                _licenceStatus = True

            Case LicenceStatus.Invalid, LicenceStatus.Evaluation, LicenceStatus.DomainInvalid, LicenceStatus.Expired

                _licenceStatus = True

            Case Else
                Return True
        End Select


        ' Evaluation falls to Case Else and passes with no message. Invalid shows a red error;
        ' Expired and DomainInvalid show a yellow warning. Those three return False.
        Select Case status
            Case LicenceStatus.Valid
                _licenceStatus = True

            Case LicenceStatus.Invalid
                If displayStatus Then
                    DotNetNuke.UI.Skins.Skin.AddModuleMessage(portalModuleBase, strLicenceMessage, DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
                End If
                _licenceStatus = False
            Case LicenceStatus.Expired
                If displayStatus Then
                    DotNetNuke.UI.Skins.Skin.AddModuleMessage(portalModuleBase, strLicenceMessage, DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.YellowWarning)
                End If
                _licenceStatus = False
            Case LicenceStatus.DomainInvalid
                If displayStatus Then
                    DotNetNuke.UI.Skins.Skin.AddModuleMessage(portalModuleBase, strLicenceMessage, DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.YellowWarning)
                End If
                _licenceStatus = False
            Case Else
                _licenceStatus = True
        End Select


        Return _licenceStatus
    End Function
End Class


''' <summary>
''' Subclass that points the library's evaluation storage at a file, psSiteSearchv4.eval, in the
''' portal's psLicensing folder, the same folder setupLicense uses.
''' </summary>
Public Class CryptoLicenseCustom
    Inherits CryptoLicense

    Private path As String
    Private fileName As String

    Public Overrides Function IsMachineCodeValid() As Boolean
        Return True
    End Function

    'Saves evaluation info - this class - uses a file
    Protected Overrides Sub SaveEvaluationInfo(ByVal info As Byte())
        ' Any error is swallowed, so a failed save leaves the old file or no file, with no sign to
        ' the caller.
        Try
            If Not Directory.Exists(path) Then
                Directory.CreateDirectory(path)
            End If
            ' The old file is deleted first, so the new file holds only this call's data.
            If File.Exists(path & fileName) Then
                File.Delete(path & fileName)
            End If
            Using fs As FileStream = File.Create(path & fileName)
                fs.Write(info, 0, info.Length)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    'Loads evaluation info created previously 
    Protected Overrides Function LoadEvaluationInfo() As Byte()
        ' A missing or unreadable file returns Nothing to the library.
        Try
            Return File.ReadAllBytes(path & fileName)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub New(ByVal validationKey As String)
        MyBase.New(validationKey)
        ' Both constructors need HttpContext.Current and a current portal, or MapPath fails.
        path = HttpContext.Current.Server.MapPath(DotNetNuke.Entities.Portals.PortalController.Instance.GetCurrentPortalSettings().HomeDirectory) & "psLicensing\"
        fileName = "psSiteSearchv4.eval"
    End Sub

    Public Sub New()
        MyBase.New()
        path = HttpContext.Current.Server.MapPath(DotNetNuke.Entities.Portals.PortalController.Instance.GetCurrentPortalSettings().HomeDirectory) & "psLicensing\"
        fileName = "psSiteSearchv4.eval"
    End Sub
End Class
