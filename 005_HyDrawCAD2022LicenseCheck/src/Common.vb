Imports System.Reflection
Imports FlxDotNetClient
Imports System.Runtime.InteropServices
Imports HyDrawCAD2022
Imports HyDrawLicenseManagerSettings
Imports VestLocalization
Imports System.Security
Imports System.Security.Permissions
Imports FNOWebServiceClient

''' <summary>
''' Shared state and helpers for the licensing code: each licensing model maps to its own storage
''' folder, server URIs and tokens come from native exports, and entitlement data comes from web
''' service calls. Its public fields are read and written across the add-in, so values such as
''' oLicenseType-driven paths depend on what callers set beforehand.
''' </summary>
Friend Module Common
    ''' <summary>
    ''' Same key that CheckBorrowAllowed searches for, though that check uses its own literal rather
    ''' than this constant.
    ''' </summary>
    Public Const BorrowFeatueSelector As String = "ALLOW_BORROW"
    Public Const IsStandAlone As String = "bStandAlone"
    ''' <summary>
    ''' IsValidToken compares this with the requested server name, so a cached token is only reused
    ''' while it was issued for the server stored here.
    ''' </summary>
    Public ServerIP_Old As String
    Public ServerIP_New As String
    Public StandaloneCLSID As String
    Public NetworkLocalServer As String
    Public NetworkLocalPort As String
    Public NetworkCloudCLSID As String

    Public ServerURLFirstPart As String = "https://your-tenant-uat.compliance.flexnetoperations.com/instances/"
    ''' <summary>
    ''' Module fields initialise in textual order, so this instance must stay declared above the
    ''' resource-backed strings that call GetString on it.
    ''' </summary>
    Private resmanager As New ResManager
    Public ReadOnly processingCapabilityResponse As String = "Processing capability response"
    Public ReadOnly acquiringLicense As String = resmanager.GetString("AcquiringLicense")
    Public ReadOnly emptyIdentity As String = "License-enabled code requires client identity data," & vbCrLf & "which you create with pubidutil and printbin -CS." & vbCrLf & "See the User Guide for more information."
    Public ReadOnly attemptingAcquire As String = resmanager.GetString("AttemptingToReturnLicenseForFeatureVersion")
    ''' <summary>
    ''' The {0} and {1} placeholders take the feature name and version when passed to String.Format.
    ''' </summary>
    Public ReadOnly licenseAcquired As String = "License acquisition for feature '{0}' version '{1}' successful"
    Public ReadOnly attemptingReturn As String = "Attempting to return license for feature '{0}' version '{1}'"
    Public ReadOnly attemptingAcquireF As String = resmanager.GetString("AttemptingToAcquireLicenseFor")
    Public ReadOnly LicenseActivationFail As String = resmanager.GetString("LicenseActivationFailed")
    Public ReadOnly attemptingToReturn As String = resmanager.GetString("AttemptingToReturnLicenseFor")
    Public ReadOnly licenseReturned As String = "License for feature '{0}' version '{1}' successfully returned"
    Public ServerPort As String = "7070"
    Public BorrowIntervalInMinutes As Integer = 300
    Public MaxBorrowPeriod As Integer = 30
    Public MsgBoxCaption As String = "HyDraw"
    Public GetLicenseText As String = "Get License"
    ''' <summary>
    ''' Second resource manager, declared before BorrowText and ReturnText for the same
    ''' initialisation-order reason.
    ''' </summary>
    Private resman As New ResManager
    Public BorrowText As String = resman.GetString("Borrow")
    Public ReturnText As String = resman.GetString("Return")
    Public TransferText As String = "Transfer"
    Public NetworkCloud As String = "Cloud License"
    Public NetworkCloudOld As String = "Network, Cloud"
    Public NetworkLocal As String = "Network License"
    Public NetworkLocalOld As String = "Network, Local"
    Public StandAlone As String = "Machine-Locked"
    Public StandAloneOld As String = "Stand-Alone"
    Public Trial As String = "Trial"
    Public ReleaseText As String = "Release"

    ''' <summary>
    ''' The setting is read as a number of hours, so a value of 24 gives a one-day interval.
    ''' </summary>
    Public MaxSycnInterval As TimeSpan = TimeSpan.FromHours(HyDrawLicenseManagerSettings.Common.MaxSycnInterval)
    Public ReadOnly LicenseServerSyncMsg As String = "License server not synchronized."

    Public FirstTime As Boolean = True
    Public RenewTimePeriod As Short = 30
    Public RenewTimeIntervalSA As Short = HyDrawLicenseManagerSettings.Common.ReActivateSAYearly
    Public FinalExpirationSA As String = Nothing
    Public ExpirationSAPerpetual As String = Nothing

    Public CLSExpirationDate As String = Nothing
    ''' <summary>
    ''' Holds the token that IsValidToken may replace through its ByRef parameter; a default
    ''' structure has no expiry, which forces regeneration.
    ''' </summary>
    Public Auth_Token As cGenerateToken.LicenseToken
    Public oApp As Object
    Public AddInLoad As Boolean
    Public ReturnSuccess As Boolean
    Public IsLicenseChnageValid As Boolean
    Public DateFormat As String
    ''' <summary>
    ''' Fills a caller-supplied ANSI buffer with the locale value and returns the number of
    ''' characters written, counting the terminating null.
    ''' </summary>
    Public Declare Function GetLocaleInfo Lib "kernel32" Alias "GetLocaleInfoA" (ByVal Locale As Long, ByVal LCType As Long, ByVal lpLCData As String, ByVal cchData As Long) As Long
    Public Const LOCALE_USER_DEFAULT As Integer = &H400
    Public Const LOCALE_SSHORTDATE As Integer = &H1F ' short date format string
    ''' <summary>
    ''' Each native export below returns a pointer to an ANSI string; the managed wrappers copy it
    ''' with PtrToStringAnsi and turn exceptions into an empty result.
    ''' </summary>
    <DllImport("VESTClientURIs.dll", EntryPoint:="CLSClientURI", CallingConvention:=CallingConvention.Cdecl)>
    Private Function CLSClientURI(ByVal ServerInstanceID As String) As IntPtr
    End Function
    <DllImport("VESTClientURIs.dll", EntryPoint:="ClientIdentityData", CallingConvention:=CallingConvention.Cdecl)>
    Private Function ClientIdentityData(ByVal byteArray As IntPtr, ByRef size As Integer) As Integer
    End Function
    <DllImport("VESTClientURIs.dll", EntryPoint:="LLSClientURI", CallingConvention:=CallingConvention.Cdecl)>
    Private Function LLSClientURI(ByVal ServerName As String, ByVal Port As String) As IntPtr
    End Function
    <DllImport("VESTClientURIs.dll", EntryPoint:="SAClientURI", CallingConvention:=CallingConvention.Cdecl)>
    Private Function SAClientURI() As IntPtr
    End Function
    <DllImport("VESTAuthorizationForClient.dll", EntryPoint:="GetSyncURI", CallingConvention:=CallingConvention.Cdecl)>
    Private Function GetSyncURI(ByVal ServerName As String, ByVal Port As String, ByVal ServerInstanceID As String) As IntPtr
    End Function
    <DllImport("VESTAuthorizationForClient.dll", EntryPoint:="ServerInstanceURI", CallingConvention:=CallingConvention.Cdecl)>
    Private Function ServerInstanceURI(ByVal ServerName As String, ByVal Port As String) As IntPtr
    End Function
    <DllImport("VESTAuthorizationForClient.dll", EntryPoint:="GetAuthorizationToken", CallingConvention:=CallingConvention.Cdecl)>
    Private Function GetAuthorizationToken(ByVal ServerName As String, ByVal Port As String) As IntPtr
    End Function
    Public ResponseM As ICapabilityResponse
    Public Success As Boolean
    Public FeatureCount As String
    Public FeatureCountAvailable As String
    Public acquiredLicense As ILicense
    Public DesiredFeatureName As String
    Public DesiredFeatureVersion As String
    Public BorrowIntervalSA As Integer
    Public licensing As ILicensing
    Public MaxBorrowDays As Integer
    Public BorrowInterval As Integer

    ''' <summary>
    ''' Picks the storage folder from the current oLicenseType and creates it on demand; the result
    ''' is the empty string when machine-locked storage is selected without write permission.
    ''' </summary>
    Public Function TrustedStorageFilesPath() As String
        Dim sTrustedStoragePath As String = String.Empty
        ' Cloud storage is per user (roaming application data), while network, machine-locked and
        ' trial storage sit under the shared public documents folder.
        If ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.Cloud Then
            sTrustedStoragePath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VEST\Embedded\" + HyDrawLicenseManagerSettings.Common.TrustedStorageLocationFolder + "\NC")
        ElseIf ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.Network_Local Then
            sTrustedStoragePath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "VEST\Embedded\" + HyDrawLicenseManagerSettings.Common.TrustedStorageLocationFolder + "\NL")
        ElseIf ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.StandAlone Then
            ' Without write permission the path stays empty after a message box, which also skips
            ' folder creation below.
            If IsWritePermission Then
                sTrustedStoragePath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "VEST\Embedded\" + HyDrawLicenseManagerSettings.Common.TrustedStorageLocationFolder + "\SA")
            Else
                MsgBox("Access Denied." + vbCrLf + "No Read/Write permission for common application Data folder.", MsgBoxStyle.OkOnly, MsgBoxCaption)
            End If
        Else
            sTrustedStoragePath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "VEST\Embedded\" + HyDrawLicenseManagerSettings.Common.TrustedStorageLocationFolder + "\TR")
        End If
        If sTrustedStoragePath <> "" Then
            If Not System.IO.Directory.Exists(sTrustedStoragePath) Then
                ' A trial folder is not recreated once a trial expiry date has been stored (the
                ' setting differs from the default Date); every other model, or a trial with no
                ' stored date, gets the folder created.
                If Not (ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.TrialLicense And Not My.Settings.TrialExpiryDate.Equals(New Date)) Then
                    System.IO.Directory.CreateDirectory(sTrustedStoragePath)
                End If
            End If
        End If
        Return sTrustedStoragePath
    End Function

    ''' <summary>
    ''' Always the machine-locked ("SA") folder, regardless of the current licensing model.
    ''' </summary>
    Public ReadOnly Property GlobalSettingsPath As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) + "\VEST\Embedded\" + HyDrawLicenseManagerSettings.Common.TrustedStorageLocationFolder + "\" + "SA"
        End Get
    End Property

    ''' <summary>
    ''' Asks code access security whether write access to GlobalSettingsPath is granted; it neither
    ''' opens nor creates anything on disk, and any exception counts as no permission.
    ''' </summary>
    Public ReadOnly Property IsWritePermission As Boolean
        Get
            Dim directoryPath As String = GlobalSettingsPath
            Try
                Dim fileIOPerm As New FileIOPermission(FileIOPermissionAccess.Write, directoryPath)
                If SecurityManager.IsGranted(fileIOPerm) Then
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same layout as TrustedStorageFilesPath but keyed by the argument, with no cloud branch
    ''' (cloud falls through to the trial folder) and no folder creation.
    ''' </summary>
    Public Function GetTrustedStorageFilesPath(ByVal LicType As ClsCommonLicensing.ClientLicensingModel) As String
        Dim sTrustedStoragePath As String = String.Empty
        If LicType = ClsCommonLicensing.ClientLicensingModel.Network_Local Then
            sTrustedStoragePath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "VEST\Embedded\" + HyDrawLicenseManagerSettings.Common.TrustedStorageLocationFolder + "\" + "NL")
        ElseIf LicType = ClsCommonLicensing.ClientLicensingModel.StandAlone Then
            If IsWritePermission = True Then
                sTrustedStoragePath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "VEST\Embedded\" + HyDrawLicenseManagerSettings.Common.TrustedStorageLocationFolder + "\" + "SA")
            Else
                MsgBox("Access Denied." + vbNewLine + "No Read/Write permission for common application Data folder.", MsgBoxStyle.OkOnly, MsgBoxCaption)
            End If
        Else
            sTrustedStoragePath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "VEST\Embedded\" + HyDrawLicenseManagerSettings.Common.TrustedStorageLocationFolder + "\" + "TR")
        End If
        Return sTrustedStoragePath
    End Function

    ''' <summary>
    ''' Process-wide setting that applies to connections opened afterwards, so it has to run before
    ''' the web service calls below to allow TLS 1.0 through 1.2.
    ''' </summary>
    Public Sub SetProtocol()
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12 Or System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls
    End Sub
    ''' <summary>
    ''' Asks the native layer for the cloud or machine-locked server URI for a server instance ID;
    ''' the empty string is returned only if the call throws.
    ''' </summary>
    Friend Function GetCLServerURI(ByVal ServerInstanceID As String) As String
        Try
            Dim oPtr As IntPtr
            oPtr = CLSClientURI(ServerInstanceID)
            Return System.Runtime.InteropServices.Marshal.PtrToStringAnsi(oPtr)
        Catch ex As Exception
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Fetches the client identity bytes from the native library into a managed buffer whose size
    ''' depends on the configured license environment.
    ''' </summary>
    Friend Function GetClientIdentityData() As Byte()
        Try
            Dim sizeBuf As Integer
            Try
                ' Comparison ignores surrounding spaces and case, so " production " selects the
                ' first size; a settings read failure falls back to the same size.
                If Trim(HyDrawLicenseManagerSettings.Common.LicenseEnvironment).ToUpperInvariant = "Production".ToUpperInvariant Then
                    sizeBuf = 4010
                Else
                    sizeBuf = 4384
                End If

            Catch ex As Exception
                sizeBuf = 4010
            End Try

            Dim buffer As Array = Array.CreateInstance(GetType(Byte), sizeBuf)
            ' Pinning keeps the array from moving while the native function writes into it through
            ' its raw address; the handle is freed right after the call so the collector can move
            ' it again.
            Dim pinnedByteArray As GCHandle = GCHandle.Alloc(buffer, GCHandleType.Pinned)
            ClientIdentityData(pinnedByteArray.AddrOfPinnedObject(), sizeBuf)
            pinnedByteArray.Free()
            Return buffer
        Catch ex As Exception
            writelog(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Builds the local network server URI from server name and port through the native export.
    ''' </summary>
    Friend Function GetLLServerURI(ByVal ServerName As String, ByVal Port As String) As String
        Try
            Dim oPtr As IntPtr
            oPtr = LLSClientURI(ServerName, Port)
            Return System.Runtime.InteropServices.Marshal.PtrToStringAnsi(oPtr)
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Names the three steps of a capability exchange: generate the request, send it, process the
    ''' response.
    ''' </summary>
    Public Enum RequestType
        generateCapabilityRequest
        processCapabilityResponse
        sendCapabilityRequest
    End Enum
    Public Enum LicenseStatus
        Active
        Returned
        Expired
        Invalid
    End Enum

    ''' <summary>
    ''' Chooses the URI builder from oLicenseType: network-local uses name and port, while
    ''' machine-locked and cloud pass ServerName to GetCLServerURI as the instance ID and ignore
    ''' Port.
    ''' </summary>
    Public Function GetURIofServer(Optional ByVal ServerName As String = Nothing, Optional ByVal Port As String = Nothing) As String

        Dim EntitlementstrICP As String
        If (ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.Network_Local) Then
            EntitlementstrICP = GetLLServerURI(ServerName, Port)
            writelog("Check for Network")
        ElseIf (ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.StandAlone) Then
            EntitlementstrICP = GetCLServerURI(ServerName)
            writelog("Check for Machine Lock")
        Else 'If cloud
            Dim CloudEnv As Boolean = True  'url localization
            EntitlementstrICP = GetCLServerURI(ServerName)
        End If
        Return EntitlementstrICP
    End Function
    Friend Function GetSAServerURI() As String
        Try
            Dim oPtr As IntPtr
            oPtr = SAClientURI()
            Return System.Runtime.InteropServices.Marshal.PtrToStringAnsi(oPtr)
        Catch ex As Exception
        End Try
        Return ""
    End Function
    Friend Function GetSync_URI(ByVal ServerName As String, ByVal ServerPort As String, ByVal ServerInstanceID As String) As String
        Try
            Dim oPtr As IntPtr
            oPtr = GetSyncURI(ServerName, ServerPort, ServerInstanceID)
            Return System.Runtime.InteropServices.Marshal.PtrToStringAnsi(oPtr)
        Catch ex As Exception
        End Try
        Return ""
    End Function
    Friend Function ServerInstance_URI(ByVal ServerName As String, ByVal ServerPort As String) As String
        Try
            Dim oPtr As IntPtr
            oPtr = ServerInstanceURI(ServerName, ServerPort)
            Return System.Runtime.InteropServices.Marshal.PtrToStringAnsi(oPtr)
        Catch ex As Exception
        End Try
        Return ""
    End Function
    Friend Function VGetAuthorizationToken(ByVal ServerName As String, ByVal ServerPort As String) As String
        Try
            Dim oPtr As IntPtr
            oPtr = GetAuthorizationToken(ServerName, ServerPort)
            Return System.Runtime.InteropServices.Marshal.PtrToStringAnsi(oPtr)
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Case-insensitive substring test on the vendor string: "x;allow_borrow:true" gives True, but
    ''' "ALLOW_BORROW: TRUE" with a space gives False, and Nothing gives False.
    ''' </summary>
    Public Function CheckBorrowAllowed(ByVal VendorString As String) As Boolean
        If VendorString IsNot Nothing Then
            If VendorString.ToUpperInvariant.Contains("ALLOW_BORROW:TRUE") Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same substring rule as CheckBorrowAllowed, for the IsStandAlone key.
    ''' </summary>
    Public Function CheckSABorrowAllowed(ByVal VendorString As String) As Boolean
        If VendorString IsNot Nothing Then
            If VendorString.ToUpperInvariant.Contains("BSTANDALONE:TRUE") Then Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Removes the files, but not subfolders, from the current model's storage folder; each
    ''' TrustedStorageFilesPath call can create the folder or show the permission message, and any
    ''' I/O error is logged and swallowed.
    ''' </summary>
    Public Sub DeleteTrustedStorageByType()
        Try
            If System.IO.Directory.Exists(TrustedStorageFilesPath()) Then
                ' Second path lookup; an empty path was already excluded because Directory.Exists
                ' returns False for it.
                Dim di As New IO.DirectoryInfo(TrustedStorageFilesPath())
                Dim aryFi As IO.FileInfo() = di.GetFiles()
                For Each dr As IO.FileInfo In aryFi
                    writelog("DELETING FOLDER")
                    dr.Delete()
                Next
            End If
        Catch ex As Exception
            writelog(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the trial folder's files without creating it, because GetTrustedStorageFilesPath
    ''' never creates folders; errors are ignored.
    ''' </summary>
    Public Sub DeleteTrialTrustedStorage()
        Try
            Dim trialfilepath As String = GetTrustedStorageFilesPath(ClsCommonLicensing.ClientLicensingModel.TrialLicense)
            If System.IO.Directory.Exists(trialfilepath) Then
                Dim di As New IO.DirectoryInfo(trialfilepath)
                Dim aryFi As IO.FileInfo() = di.GetFiles()
                For Each dr As IO.FileInfo In aryFi
                    dr.Delete()
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Online mode asks the entitlement web service for the activation's expiry and passes ErrorMsg
    ''' through ByRef; offline mode returns Nothing and leaves ErrorMsg untouched.
    ''' </summary>
    Public Function GetExpiryDate(ByVal ActivationID As String, ByVal ActivateOnline As Boolean, Optional ByRef ErrorMsg As String = Nothing) As String

        Dim oWebService As FNOWebServiceClient.FNOWebService
        Dim retunID As String
        If ActivateOnline Then
            oWebService = New FNOWebServiceClient.FNOWebService
            retunID = oWebService.GetExpiryDate(ActivationID, ErrorMsg, False)
            If retunID Is Nothing Then
                ErrorMsg = ErrorMsg
            End If
            oWebService = Nothing
        Else
            retunID = Nothing
        End If

        Return retunID
    End Function


    ''' <summary>
    ''' Returns True only when the service's license type for the activation matches the selected
    ''' model; every other path sets ErrorMsg and falls out of the function, which yields False.
    ''' </summary>
    Public Function ValidateEntitlementLicenseType(ByVal ActivationID As String, ByVal SelectedLicenseModel As ClsCommonLicensing.ClientLicensingModel, Optional ByRef ErrorMsg As String = Nothing) As Boolean

        Dim oWebService As FNOWebServiceClient.FNOWebService = New FNOWebServiceClient.FNOWebService
        Try
            Dim LicType As String = oWebService.GetLicenseType(ActivationID, ErrorMsg, False)
            If LicType IsNot Nothing Then
                ' Any type text other than the two matched strings, including cloud types, is
                ' treated as trial, so a trial selection accepts all of them.
                Dim GetLicType As ClsCommonLicensing.ClientLicensingModel = ClsCommonLicensing.ClientLicensingModel.TrialLicense
                If LicType = "Stand-Alone" Then
                    GetLicType = ClsCommonLicensing.ClientLicensingModel.StandAlone
                ElseIf LicType = "Network - Local" Then
                    GetLicType = ClsCommonLicensing.ClientLicensingModel.Network_Local
                End If
                ' Example: the service returns "Network - Local" and the caller selected
                ' StandAlone, so the models differ and ErrorMsg becomes "Invalid Activation ID.".
                If GetLicType = SelectedLicenseModel Then
                    Return True
                Else
                    ErrorMsg = "Invalid Activation ID."
                End If
            Else
                ErrorMsg = "Invalid Activation ID."
            End If

        Catch ex As Exception
            ErrorMsg = ex.Message
        End Try
        oWebService = Nothing
    End Function

    ''' <summary>
    ''' Shows the license dialog owned by the host's main window when a host object is given, so it
    ''' stays in front of that window.
    ''' </summary>
    Friend Sub LicenseManagerShowDialog(ByVal oApp As Object, ByRef oLicenseManager As LicenseOptionsHyDraw)
        If oApp Is Nothing Then
            oLicenseManager.ShowDialog()
        Else
            Dim FrameHWND As Long
            Try
                ' Late-bound calls on the host object: MainFrameHWND is tried first, then
                ' Frame.GetHwnd().
                FrameHWND = oApp.MainFrameHWND
            Catch ex As Exception
                Try
                    FrameHWND = oApp.Frame.GetHwnd()
                Catch
                    ' If neither handle lookup works, the dialog opens without an owner instead of
                    ' failing.
                    oLicenseManager.ShowDialog()
                    Exit Sub
                End Try
            End Try
            oLicenseManager.ShowDialog(New GetWindow(FrameHWND))

        End If
    End Sub


    ''' <summary>
    ''' Reads the user's short date pattern from the Windows locale settings into the ByRef
    ''' argument.
    ''' </summary>
    Public Sub GetDateFormatFromSystem(ByRef DateFormat As String)
        DateFormat = Space(255)
        Dim RetVal As Long = GetLocaleInfo(LOCALE_USER_DEFAULT, LOCALE_SSHORTDATE, DateFormat, Len(DateFormat))
        ' RetVal counts the terminating null, so subtracting one trims it; a failed call returns
        ' zero, and Left with -1 then throws.
        DateFormat = Left(DateFormat, RetVal - 1)
    End Sub
    ''' <summary>
    ''' Returns the current culture's short date pattern, using "dd/MMM/yyyy" if reading it throws.
    ''' </summary>
    Public Function GetLocalDateFormat() As String
        Dim LocalDateFormat As String
        Try
            ' Clearing cached culture data makes regional setting changes made while the process
            ' runs show up in the pattern.
            System.Globalization.CultureInfo.CurrentCulture.ClearCachedData()
            LocalDateFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        Catch ex As Exception
            LocalDateFormat = "dd/MMM/yyyy"
        End Try
        Return LocalDateFormat
    End Function
    Public Sub writelog(ByVal str As String)
        Try


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the cloud instance's feature list exactly as the web service gives it, with no
    ''' filtering.
    ''' </summary>
    Public Function GetCloudLicenseFeatures(instanceId As String) As List(Of Feature)
        Dim oWebService As New FNOWebService()
        Dim features As List(Of Feature) = oWebService.GetFeatureListForCloudLicense(instanceId)
        oWebService = Nothing
        Return features
    End Function

End Module

''' <summary>
''' Produces and checks authorization tokens for a license server; the server name and port live in
''' shared fields that GenerateTokenData reads, so they must be set before any token is generated.
''' </summary>
Public Class cGenerateToken

    ''' <summary>
    ''' Expiry and token text split from the native "expiry$token" string; a default value has no
    ''' expiry date and no token.
    ''' </summary>
    Public Structure LicenseToken
        Public Expiary As Date
        Public Token As String
    End Structure

    ''' <summary>
    ''' Shared by all instances and written by both SetServerPortValues and GenerateToken, so the
    ''' last caller decides which server the next token comes from.
    ''' </summary>
    Private Shared serverName As String
    Private Shared serverPort As String
    Public Sub SetServerPortValues(vServerName As String, vServerPort As String)
        serverName = vServerName
        serverPort = vServerPort
    End Sub
    ''' <summary>
    ''' Records the server first, because GenerateTokenData takes its server from the shared fields
    ''' rather than from parameters.
    ''' </summary>
    Private Shared Function GenerateToken(vServerName As String, vServerPort As String) As LicenseToken

        serverName = vServerName
        serverPort = vServerPort
        Return GenerateTokenData()

    End Function
    ''' <summary>
    ''' Parses the native result as "&lt;expiry&gt;$&lt;token&gt;": only the first two '$'-separated
    ''' parts are used, and a string without '$' splits into one element, leaving the token at its
    ''' default.
    ''' </summary>
    Private Shared Function GenerateTokenData(Optional ByRef strMsg As String = Nothing) As LicenseToken
        Dim oMyLicenseToken As LicenseToken
        Dim oLicenseToken As LicenseToken
        Dim str = Common.VGetAuthorizationToken(serverName, serverPort)

        Try
            ' A Nothing result makes Split throw; the exception text goes to strMsg and the
            ' default token is returned.
            Dim oTokenData() As String = str.Split("$"c)
            If oTokenData IsNot Nothing Then
                ' UBound above zero means at least two parts exist, so indexes 0 and 1 are safe; a
                ' date that fails to parse throws and ends up in strMsg.
                If UBound(oTokenData) > 0 Then
                    oLicenseToken.Expiary = Date.Parse(oTokenData(0))
                    oLicenseToken.Token = oTokenData(1)
                End If
                oMyLicenseToken = oLicenseToken
            End If
        Catch ex As Exception
            strMsg = ex.Message
        End Try

        Return oMyLicenseToken
    End Function


    ''' <summary>
    ''' Keeps the caller's token when it is still unexpired and belongs to the requested server;
    ''' otherwise it fetches a new one, writes it back through ipToken and reports whether that one
    ''' is unexpired.
    ''' </summary>
    Public Shared Function IsValidToken(vServerName As String, vServerPort As String, ByRef ipToken As LicenseToken) As Boolean

        Dim result = False

        If ipToken.Expiary = Nothing Then
            result = False
        End If

        ' Both conditions are needed: a future expiry alone is not enough if the token was issued
        ' while ServerIP_Old named a different server.
        If Date.Parse(ipToken.Expiary).CompareTo(Now) > 0 And Common.ServerIP_Old = vServerName Then
            result = True
        End If

        If Not result Then

            ' The ByRef assignment replaces the caller's stored token even when the new one is
            ' already expired or empty.
            ipToken = GenerateToken(vServerName, vServerPort)
            If ipToken.Expiary = Nothing Then
                result = False
            End If

            If Date.Parse(ipToken.Expiary).CompareTo(Now) > 0 Then
                result = True
            End If

        End If

        Return result

    End Function

End Class
