Imports FlxDotNetClient
Imports HyDrawLicenseManagerSettings

''' <summary>
''' Licensing calls over the licence-server client, for one server: a network licence server's name,
''' or the instance ID of a cloud or machine-locked licence. A licensing object holds the client
''' identity and the trusted storage of the current licence model (ClsCommonLicensing.oLicenseType);
''' a licence is taken out of that storage after a capability request to the server has put a seat
''' there. The results go to the shared fields of Common that the callers read afterwards:
''' licensing, acquiredLicense, FeatureCount, FeatureCountAvailable, ResponseM, MaxBorrowDays,
''' FinalExpirationSA and ExpirationSAPerpetual.
''' </summary>
Public Class cCloudLicensingFuntions

    Private ReadOnly sServerID As String
    Private ReadOnly ResManager As New VestLocalization.ResManager

    ''' <summary>
    ''' True while the licence held is a borrowed one.
    ''' </summary>
    Public Shared IsBorrow As Boolean

    ''' <summary>
    ''' The trial's expiry as AddTrialLicense last found it.
    ''' </summary>
    Public Shared TrialExpirationDate As Date

    Public Sub New(ByVal ServerID As String)
        sServerID = ServerID
    End Sub

#Region "Shared"
    ''' <summary>
    ''' A new licensing object for the current licence model: the trial identity for a trial, the
    ''' product's client identity otherwise, and the model's trusted-storage folder. Nothing when the
    ''' identity can't be had or the client refuses it.
    ''' </summary>
    Public Shared Function GetNewLicensing() As ILicensing
        Try
            Dim IdentityData As Byte() = If(ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.TrialLicense, TrialIdentityData, GetClientIdentityData())
            If IdentityData Is Nothing Then
                writelog(emptyIdentity)
                Return Nothing
            End If
            Return New Licensing(IdentityData, TrustedStorageFilesPath())
        Catch ex As Exception
            HandleException(ex, MsgBoxCaption, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Takes a licence for the feature out of the licensing object's trusted storage; Nothing, with
    ''' the reason in ErrorMsg, when none can be had.
    ''' </summary>
    Public Shared Function AcquireLicense(ByVal FeatureName As String, ByVal FeatureVersion As String, ByVal oLicensing As ILicensing, ByRef ErrorMsg As String) As ILicense
        If oLicensing Is Nothing Then
            ErrorMsg = emptyIdentity
            Return Nothing
        End If
        Try
            writelog(attemptingAcquireF & " " & FeatureName & " " & FeatureVersion)
            Dim oLicense As ILicense = DirectCast(oLicensing.LicenseManager, ILicenseAcquisition).Acquire(FeatureName, FeatureVersion)
            writelog(String.Format(licenseAcquired, FeatureName, FeatureVersion))
            Return oLicense
        Catch ex As Exception
            ErrorMsg = HandleException(ex, MsgBoxCaption, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' True when this machine's trusted storage holds the feature, so one of the seats in use is
    ''' this machine's own.
    ''' </summary>
    Public Shared Function CheckNamedFeatureExistsInTSForLicenseInUseCount(ByVal oLicensing As ILicensing, ByVal FeatureName As String, ByVal FeatureVersion As String) As Boolean
        Return FindFeatureInTS(oLicensing, FeatureName, FeatureVersion) IsNot Nothing
    End Function

    ''' <summary>
    ''' The text of a licensing failure (its message, and that of its cause), logged, and shown
    ''' under Caption (the licence caption when empty) when ShowMessage is set.
    ''' </summary>
    Public Shared Function HandleException(ByVal ex As Exception, ByVal Caption As String, ByVal ShowMessage As Boolean) As String
        Dim sMessage As String = ex.Message
        If ex.InnerException IsNot Nothing Then sMessage &= vbCrLf & ex.InnerException.Message
        writelog(sMessage)
        If ShowMessage Then MsgBox(sMessage, MsgBoxStyle.Critical, If(String.IsNullOrEmpty(Caption), MsgBoxCaption, Caption))
        Return sMessage
    End Function

    ''' <summary>
    ''' The valid feature of that name and version in the licensing object's trusted storage, as
    ''' granted by the server kind of the current model; Nothing when it holds none.
    ''' </summary>
    Private Shared Function FindFeatureInTS(ByVal oLicensing As ILicensing, ByVal FeatureName As String, ByVal FeatureVersion As String) As IFeature
        If oLicensing Is Nothing Then Return Nothing
        Dim oServer As LicenseServerInstance = If(ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.Network_Local, LicenseServerInstance.Local, LicenseServerInstance.Cloud)
        Return oLicensing.LicenseManager.GetTrustedStorageFeatureCollection(oServer, True).FirstOrDefault(Function(f) f.Name = FeatureName AndAlso f.Version = FeatureVersion)
    End Function

    Private Shared Function ExpiryText(ByVal Expiration As Date?) As String
        Return If(Expiration.HasValue, Expiration.Value.ToString("dd-MM-yyyy", Globalization.CultureInfo.InvariantCulture), "")
    End Function
#End Region

#Region "Checkout and return"
    ''' <summary>
    ''' Asks this server for a seat of the feature (borrowed for BorrowDays days when above 0), which
    ''' puts it into the trusted storage of a new licensing object, and takes the licence out. On
    ''' success that licensing object and the licence become the shared licensing and
    ''' acquiredLicense; otherwise ErrorMsg says why.
    ''' </summary>
    Private Function CheckOut(ByVal FeatureName As String, ByVal FeatureVersion As String, ByVal BorrowDays As Integer, ByRef ErrorMsg As String, ByRef oLicense As ILicense) As Boolean
        Dim oLicensing As ILicensing = GetNewLicensing()
        If oLicensing Is Nothing Then
            ErrorMsg = emptyIdentity
            Return False
        End If
        Try
            writelog(acquiringLicense)
            oLicensing.LicenseManager.SendCapabilityRequest(GetURIofServer(sServerID, ServerPort), FeatureName, FeatureVersion, 1, BorrowDays, False)
            oLicense = DirectCast(oLicensing.LicenseManager, ILicenseAcquisition).Acquire(FeatureName, FeatureVersion)
            licensing = oLicensing
            acquiredLicense = oLicense
            IsBorrow = BorrowDays > 0
            Return True
        Catch ex As Exception
            ErrorMsg = HandleException(ex, MsgBoxCaption, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Activates the licence with this server and checks a seat out; ErrorMsg starts with the
    ''' activation-failed text when it can't.
    ''' </summary>
    Public Function AcivateOnlineAndCheckOut(ByVal FeatureName As String, ByVal FeatureVersion As String, ByRef ErrorMsg As String, ByRef oLicense As ILicense) As Boolean
        If CheckOut(FeatureName, FeatureVersion, 0, ErrorMsg, oLicense) Then Return True
        ErrorMsg = LicenseActivationFail & vbCrLf & ErrorMsg
        Return False
    End Function

    ''' <summary>
    ''' Borrows a seat for the given days: it stays in this machine's trusted storage until it is
    ''' returned or the days are over. IsBorrow is set on success; otherwise Msg says why.
    ''' </summary>
    Public Function BorrowFeature(ByVal FeatureName As String, ByVal FeatureVersion As String, ByVal Days As Integer, ByRef Msg As String, ByRef oLicense As ILicense) As Boolean
        Return CheckOut(FeatureName, FeatureVersion, Days, Msg, oLicense)
    End Function

    ''' <summary>
    ''' Gives the licence back. With ReturnToServer a capability request for no seats tells the server
    ''' at ServerURI; then the licence is no longer held, IsBorrow is cleared and, with
    ''' ClearTrustedStorage, the model's trusted storage is emptied. False, with the reason in
    ''' ErrorMsg (shown when ShowMessage is set and the program is not ending), when nothing is held
    ''' or the server refuses.
    ''' </summary>
    Public Function CheckIn(ByVal ServerURI As String, ByVal oLicensing As ILicensing, ByVal FeatureName As String, ByVal FeatureVersion As String, ByVal oLicense As ILicense, ByRef ErrorMsg As String, ByVal ReturnToServer As Boolean, ByVal ClearTrustedStorage As Boolean, ByVal ShowMessage As Boolean, ByVal CalledOnTerminate As Boolean) As Boolean
        Try
            writelog(attemptingToReturn & " " & FeatureName & " " & FeatureVersion)
            If oLicense Is Nothing OrElse oLicensing Is Nothing Then
                Throw New InvalidOperationException(String.Format("No license for feature '{0}' version '{1}' is held.", FeatureName, FeatureVersion))
            End If
            If ReturnToServer Then oLicensing.LicenseManager.SendCapabilityRequest(ServerURI, FeatureName, FeatureVersion, 0, 0, False)
            acquiredLicense = Nothing
            IsBorrow = False
            If ClearTrustedStorage Then DeleteTrustedStorageByType()
            writelog(String.Format(licenseReturned, FeatureName, FeatureVersion))
            Return True
        Catch ex As Exception
            ErrorMsg = HandleException(ex, MsgBoxCaption, ShowMessage And Not CalledOnTerminate)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns (transfers) the machine-locked licence to the cloud licence server of this instance
    ''' ID, so that another machine can activate it.
    ''' </summary>
    Public Function ReturnLicense(ByVal ShowMessage As Boolean) As Boolean
        Dim sError As String = ""
        Return CheckIn(GetCLServerURI(sServerID), licensing, DesiredFeatureName, DesiredFeatureVersion, acquiredLicense, sError, True, True, ShowMessage, False)
    End Function

    ''' <summary>
    ''' Gives the licence held back to the server it came from before another model is chosen; a
    ''' refusal is only logged and the switch goes on.
    ''' </summary>
    Public Sub ReturnLicenseWhileSwitching(ByVal ServerName As String, ByVal Port As String)
        Dim sError As String = ""
        If CheckIn(GetURIofServer(ServerName, Port), licensing, DesiredFeatureName, DesiredFeatureVersion, acquiredLicense, sError, True, True, False, False) Then
            licensing.LicenseManager.Reset()
        End If
    End Sub
#End Region

#Region "Licences held"
    ''' <summary>
    ''' True when a seat borrowed earlier is still in this machine's trusted storage; it is taken out
    ''' into oLicense and its licensing object becomes the shared one.
    ''' </summary>
    Public Function IsLicenseBorrowed(ByVal FeatureName As String, ByVal FeatureVersion As String, ByRef oLicense As ILicense) As Boolean
        Dim oLicensing As ILicensing = GetNewLicensing()
        If Not CheckNamedFeatureExistsInTSForLicenseInUseCount(oLicensing, FeatureName, FeatureVersion) Then Return False
        Dim sError As String = ""
        oLicense = AcquireLicense(FeatureName, FeatureVersion, oLicensing, sError)
        IsBorrow = oLicense IsNot Nothing
        If IsBorrow Then licensing = oLicensing
        Return IsBorrow
    End Function

    ''' <summary>
    ''' For a machine-locked model: True when the licence activated on this machine is in its trusted
    ''' storage. It is taken out into oLicense, with the date it was issued and its expiry
    ''' (dd-MM-yyyy, or Permanent). FinalExpirationSA gets that expiry in the local date format, and
    ''' ExpirationSAPerpetual the date by which a permanent licence is to be activated again.
    ''' </summary>
    Public Function IsSALicenseBorrowed(ByVal FeatureName As String, ByVal FeatureVersion As String, ByRef oLicense As ILicense, ByRef IssueDate As Date, ByRef ExpirationDate As String) As Boolean
        If ClsCommonLicensing.oLicenseType <> ClsCommonLicensing.ClientLicensingModel.StandAlone Then Return False
        Dim oLicensing As ILicensing = GetNewLicensing()
        Dim oFeature As IFeature = FindFeatureInTS(oLicensing, FeatureName, FeatureVersion)
        If oFeature Is Nothing Then Return False
        Dim sError As String = ""
        oLicense = AcquireLicense(FeatureName, FeatureVersion, oLicensing, sError)
        If oLicense Is Nothing Then Return False
        licensing = oLicensing
        IssueDate = oFeature.Issued.GetValueOrDefault()
        ExpirationDate = GetSAExpiredDate(FeatureName, FeatureVersion, oLicense)
        FinalExpirationSA = If(oLicense.Expiration.HasValue And Not oLicense.IsPerpetual, Format(oLicense.Expiration.GetValueOrDefault(), GetLocalDateFormat), ExpirationDate)
        ExpirationSAPerpetual = Format(IssueDate.AddDays(HyDrawLicenseManagerSettings.Common.ReActivateSAYearly), GetLocalDateFormat)
        Return True
    End Function

    ''' <summary>
    ''' Expiry of a licence (the one held when none is given, else the feature in trusted storage):
    ''' the localised Permanent for a perpetual licence, otherwise dd-MM-yyyy; an empty string when
    ''' there is none.
    ''' </summary>
    Public Function GetSAExpiredDate(ByVal FeatureName As String, ByVal FeatureVersion As String, Optional ByVal oLicense As ILicense = Nothing) As String
        If oLicense Is Nothing Then oLicense = acquiredLicense
        If oLicense IsNot Nothing Then
            Return If(oLicense.IsPerpetual, ResManager.GetString("Permanent"), ExpiryText(oLicense.Expiration))
        End If
        Dim oFeature As IFeature = FindFeatureInTS(licensing, FeatureName, FeatureVersion)
        Return If(oFeature Is Nothing, "", ExpiryText(oFeature.Expiration))
    End Function

    ''' <summary>
    ''' Expiry, in the local date format, of the cloud licence of that version in this machine's
    ''' trusted storage; Nothing when it holds none.
    ''' </summary>
    Public Function GetExpirationDateCloudLocal(ByVal FeatureVersion As String) As String
        Dim oFeature As IFeature = FindFeatureInTS(If(licensing, GetNewLicensing()), DesiredFeatureName, FeatureVersion)
        If oFeature Is Nothing OrElse Not oFeature.Expiration.HasValue Then Return Nothing
        Return Format(oFeature.Expiration.Value, GetLocalDateFormat)
    End Function

    ''' <summary>
    ''' True when the licence held may be borrowed: its vendor string allows it (ALLOW_BORROW:TRUE).
    ''' </summary>
    Public Function CanNetworkLicenseBorrowed(ByVal FeatureName As String, ByVal FeatureVersion As String, ByRef oLicense As ILicense) As Boolean
        Return oLicense IsNot Nothing AndAlso CheckBorrowAllowed(oLicense.VendorString)
    End Function

    ''' <summary>
    ''' Starts or goes on with the trial: takes the trial licence out of the trial trusted storage and
    ''' keeps its expiry in the settings. Returns the expiry stored (from this or an earlier trial),
    ''' which is the empty date when no trial licence was ever had; TrialExpirationDate gets it too.
    ''' </summary>
    Public Function AddTrialLicense() As Date
        Dim sError As String = ""
        Dim oLicensing As ILicensing = GetNewLicensing()
        Dim oLicense As ILicense = AcquireLicense(DesiredFeatureName, DesiredFeatureVersion, oLicensing, sError)
        If oLicense IsNot Nothing AndAlso oLicense.Expiration.HasValue Then
            licensing = oLicensing
            acquiredLicense = oLicense
            My.Settings.TrialExpiryDate = oLicense.Expiration.Value
            My.Settings.Save()
        End If
        TrialExpirationDate = My.Settings.TrialExpiryDate
        Return TrialExpirationDate
    End Function

    ''' <summary>
    ''' Asks the server at ServerURI what it has of the feature, without taking a seat, and keeps the
    ''' answer: MaxBorrowDays and, unless ReadBorrowLimit, FeatureCount (seats) and
    ''' FeatureCountAvailable (seats free); VendorString gets the server's vendor string. ResponseM
    ''' gets an answer without a warning; a warning is shown when ShowWarnings is set, otherwise
    ''' passed over (IgnoreWarnings tells so). A failure is thrown to the caller.
    ''' </summary>
    Public Sub SendCapabilityRequestForPreview(ByVal ServerURI As String, ByVal oLicensing As ILicensing, ByVal FeatureName As String, ByVal FeatureVersion As String, ByRef VendorString As String, ByVal ReadBorrowLimit As Boolean, ByVal ShowWarnings As Boolean, ByRef IgnoreWarnings As Boolean)
        If oLicensing Is Nothing Then Throw New InvalidOperationException(emptyIdentity)
        ResponseM = Nothing
        Dim oResponse As ICapabilityResponse = oLicensing.LicenseManager.SendCapabilityRequest(ServerURI, FeatureName, FeatureVersion, 0, 0, True)
        writelog(processingCapabilityResponse)
        MaxBorrowDays = oResponse.MaxBorrowDays
        VendorString = oResponse.VendorString
        If Not ReadBorrowLimit Then
            FeatureCount = oResponse.TotalCount.ToString()
            FeatureCountAvailable = oResponse.AvailableCount.ToString()
        End If
        If oResponse.Warning = "" Then
            ResponseM = oResponse
        ElseIf ShowWarnings Then
            MsgBox(oResponse.Warning, MsgBoxStyle.Exclamation, MsgBoxCaption)
        Else
            IgnoreWarnings = True
        End If
    End Sub
#End Region

End Class
