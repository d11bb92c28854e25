Imports FlxDotNetClient
Imports FNOWebServiceClient
Imports HyDrawLicenseManagerSettings.ClsCommonLicensing
Imports VestLocalization
Imports HyDrawCAD2022_Utility
Imports System.IO
Imports System.Globalization

''' <summary>
''' COM-visible licensing object. Each check maps the configured licence-type text to a
''' ClientLicensingModel and records it in the shared oLicenseType. It then tries, in turn, a
''' borrowed licence, a stand-alone borrow, an existing or newly acquired licence, an online
''' checkout and finally the licence options dialog. Any licence it gets is left in the shared
''' acquiredLicense for ReturnLicnese to check in.
''' </summary>
<ComClass(CLicenseCheck.ClassId, CLicenseCheck.InterfaceId, CLicenseCheck.EventsId)> Public Class CLicenseCheck
    Implements IDisposable

    ''' <summary>
    ''' Each check method rebuilds this with the current sServerID. ReturnLicnese reuses whichever
    ''' instance the last check created, so a check must run before a return.
    ''' </summary>
    Private InstClSCloudLicense As cCloudLicensingFuntions
    ''' <summary>
    ''' Server ID, port and licence-type text are read once from CUtility in the constructor, so
    ''' later changes to the stored settings are not seen by an existing instance.
    ''' </summary>
    Private sServerID As String
    Private sPortNumber As String
    Private sLicenseType As String
    ''' <summary>
    ''' These three GUIDs feed the ComClass attribute and identify the class, interface and events
    ''' to COM clients. Changing any of them breaks registrations that already refer to the old
    ''' values.
    ''' </summary>
    Public Const ClassId As String = "2C0DD07F-4828-4060-9208-9A7CE96B7AA9"
    Public Const InterfaceId As String = "83175C7C-4243-43F0-8EA4-0BD412378244"
    Public Const EventsId As String = "10E593D9-B683-4B66-B212-88A5BFD90D6B"
    ''' <summary>
    ''' Returns True only when a borrowed licence for the desired feature is found on the configured
    ''' server. In every other case it returns the default False: an empty server ID, a missing
    ''' feature name or version, no borrow, or a swallowed exception. The type mapping compares in
    ''' upper case, so the setting matches a constant regardless of letter case, and text matching
    ''' none of them becomes Trial.
    ''' </summary>
    Public Function CheckIfLicenseIsBorrowed(ByRef LicenseType As ClientLicensingModel) As Boolean
        If UCase(sLicenseType) = UCase(NetworkLocal) Or UCase(sLicenseType) = UCase(NetworkLocalOld) Then
            LicenseType = ClientLicensingModel.NetworkLocal
            ' Only the network-local model copies the stored port into the shared ServerPort
            ' before any server call.
            ServerPort = sPortNumber
        ElseIf UCase(sLicenseType) = UCase(StandAlone) Or UCase(sLicenseType) = UCase(StandAloneOld) Then
            LicenseType = ClientLicensingModel.StandAloneLocal
        ElseIf UCase(sLicenseType) = UCase(NetworkCloud) Or UCase(sLicenseType) = UCase(NetworkCloudOld) Then
            LicenseType = ClientLicensingModel.NetworkCloud
        Else
            LicenseType = ClientLicensingModel.Trial
        End If
        ' The mapped model is stored in the shared oLicenseType, which IsTrialLicense,
        ' LicenseSerialNumber, ReturnLicnese and CheckLicenseOnCommandRun read later.
        oLicenseType = LicenseType
        Dim success As Boolean
        Try
            ' Both conditions are always evaluated because And does not short-circuit. VB compares
            ' a Nothing string as equal to empty text, so either way no helper is created and the
            ' method returns False.
            If sServerID IsNot Nothing And sServerID <> "" Then
                InstClSCloudLicense = New cCloudLicensingFuntions(sServerID)
                If DesiredFeatureName IsNot Nothing And DesiredFeatureVersion IsNot Nothing Then
                    ' The borrowed licence, if any, is passed back by reference into the shared
                    ' acquiredLicense.
                    If InstClSCloudLicense.IsLicenseBorrowed(DesiredFeatureName, DesiredFeatureVersion, acquiredLicense) Then
                        success = True
                        Return True
                    End If
                End If
            Else
            End If
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Same type mapping and guards as CheckIfLicenseIsBorrowed, but it asks for a stand-alone
    ''' borrow. The issue and expiration dates come back through the optional ByRef arguments.
    ''' Returns True only when a borrow is reported and acquiredLicense is set afterwards; otherwise
    ''' it returns False.
    ''' </summary>
    Public Function CheckIfSALicenseIsBorrowed(ByRef LicenseType As ClientLicensingModel, Optional ByRef IssueDateSA As Date = Nothing, Optional ByRef ExpirationDateSA As String = Nothing) As Boolean
        If UCase(sLicenseType) = UCase(NetworkLocal) Or UCase(sLicenseType) = UCase(NetworkLocalOld) Then
            LicenseType = ClientLicensingModel.NetworkLocal
            ServerPort = sPortNumber
        ElseIf UCase(sLicenseType) = UCase(StandAlone) Or UCase(sLicenseType) = UCase(StandAloneOld) Then
            LicenseType = ClientLicensingModel.StandAloneLocal
        ElseIf UCase(sLicenseType) = UCase(NetworkCloud) Or UCase(sLicenseType) = UCase(NetworkCloudOld) Then
            LicenseType = ClientLicensingModel.NetworkCloud
        Else
            LicenseType = ClientLicensingModel.Trial
        End If
        oLicenseType = LicenseType
        Dim success As Boolean
        Try
            If sServerID IsNot Nothing And sServerID <> "" Then
                InstClSCloudLicense = New cCloudLicensingFuntions(sServerID)
                If DesiredFeatureName IsNot Nothing And DesiredFeatureVersion IsNot Nothing Then
                    If InstClSCloudLicense.IsSALicenseBorrowed(DesiredFeatureName, DesiredFeatureVersion, acquiredLicense, IssueDateSA, ExpirationDateSA) Then
                        ' A reported borrow counts only if acquiredLicense was also filled;
                        ' otherwise the method returns False even though the library call
                        ' succeeded.
                        If acquiredLicense IsNot Nothing Then
                            success = True
                        Else
                            success = False
                        End If
                        Return success
                    End If
                End If
            Else
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Unlike the other checks, this one does not require a server ID or feature name before
    ''' calling the library, and it catches no exceptions. With no licence held, it creates a fresh
    ''' licensing object and acquires the feature directly. With one already held, it revalidates
    ''' through CheckLicenseOnCommandRun. Returns True only if the chosen path succeeds.
    ''' </summary>
    Public Function CheckIfLicenseIsAlreadyExists(ByRef LicenseType As ClientLicensingModel) As Boolean
        writelog("CheckIfLicenseIsAlreadyExists")
        If UCase(sLicenseType) = UCase(NetworkLocal) Or UCase(sLicenseType) = UCase(NetworkLocalOld) Then
            LicenseType = ClientLicensingModel.NetworkLocal
            ServerPort = sPortNumber
        ElseIf UCase(sLicenseType) = UCase(StandAlone) Or UCase(sLicenseType) = UCase(StandAloneOld) Then
            LicenseType = ClientLicensingModel.StandAloneLocal
        ElseIf UCase(sLicenseType) = UCase(NetworkCloud) Or UCase(sLicenseType) = UCase(NetworkCloudOld) Then
            LicenseType = ClientLicensingModel.NetworkCloud
        Else
            LicenseType = ClientLicensingModel.Trial
        End If
        oLicenseType = LicenseType
        Dim Success As Boolean
        If acquiredLicense Is Nothing Then
            InstClSCloudLicense = New cCloudLicensingFuntions(sServerID)
            ' The new licensing object replaces the shared one, so later check-ins and resets act
            ' on it.
            licensing = cCloudLicensingFuntions.GetNewLicensing()
            Dim strError As String
            ' strError receives any acquisition message but is not passed back to the caller.
            acquiredLicense = cCloudLicensingFuntions.AcquireLicense(DesiredFeatureName, DesiredFeatureVersion, licensing, strError)
            If acquiredLicense IsNot Nothing Then Success = True
        Else
            Dim strErrorMsg As String = ""
            ' When reacquisition fails, CheckLicenseOnCommandRun runs CheckLicense and may show
            ' the options dialog before this returns.
            If CheckLicenseOnCommandRun(strErrorMsg) Then
                Success = True
            End If
        End If
        Return Success
    End Function

    ''' <summary>
    ''' Activates online and checks out the feature for the network-local, stand-alone and
    ''' network-cloud models. A Trial model, an empty server ID or a missing feature name or version
    ''' skips the checkout and returns False, as does an exception.
    ''' </summary>
    Public Function CheckLicenseInHyDraw(ByRef LicenseType As ClientLicensingModel) As Boolean
        writelog("CheckLicenseInHyDraw")
        If UCase(sLicenseType) = UCase(NetworkLocal) Or UCase(sLicenseType) = UCase(NetworkLocalOld) Then
            LicenseType = ClientLicensingModel.NetworkLocal
            writelog("NetworkLocal - lic type")
            ServerPort = sPortNumber
        ElseIf UCase(sLicenseType) = UCase(StandAlone) Or UCase(sLicenseType) = UCase(StandAloneOld) Then
            LicenseType = ClientLicensingModel.StandAloneLocal
            writelog("MachineLocked - lic type")
        ElseIf UCase(sLicenseType) = UCase(NetworkCloud) Or UCase(sLicenseType) = UCase(NetworkCloudOld) Then
            LicenseType = ClientLicensingModel.NetworkCloud
            writelog("MachineLocked - lic type")
        Else
            LicenseType = ClientLicensingModel.Trial
            writelog("Trial - lic type")
        End If
        oLicenseType = LicenseType
        Dim ErrorMessage As String
        Try
            If sServerID IsNot Nothing And sServerID <> "" Then
                InstClSCloudLicense = New cCloudLicensingFuntions(sServerID)
                If DesiredFeatureName IsNot Nothing And DesiredFeatureVersion IsNot Nothing Then
                    ' Trial is excluded here, so a trial model never gets an online checkout from
                    ' this method.
                    If oLicenseType = ClientLicensingModel.NetworkLocal Or oLicenseType = ClientLicensingModel.StandAloneLocal Or oLicenseType = ClientLicensingModel.NetworkCloud Then
                        If InstClSCloudLicense.AcivateOnlineAndCheckOut(DesiredFeatureName, DesiredFeatureVersion, ErrorMessage, acquiredLicense) Then    ' Feature 8852 - Multiplecheckouts message is not displaying
                            CheckLicenseInHyDraw = True
                            Exit Function
                        End If
                    End If
                End If
            Else
            End If

            CheckLicenseInHyDraw = False
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Main entry point for deciding whether the add-in may run. It tries, in order: an existing
    ''' borrow, a stand-alone borrow, an existing or newly acquired licence, and for network models
    ''' an online checkout. Only when all of these fail does it show the licence options dialog.
    ''' Returns True if any step succeeds or the dialog closes with OK while a licence is held; an
    ''' exception gives False.
    ''' </summary>
    Public Function CheckLicense() As Boolean
        Try
            Dim LicenseType As ClientLicensingModel
            If UCase(sLicenseType) = UCase(NetworkLocal) Or UCase(sLicenseType) = UCase(NetworkLocalOld) Then
                LicenseType = ClientLicensingModel.NetworkLocal
                ServerPort = sPortNumber
            ElseIf UCase(sLicenseType) = UCase(StandAlone) Or UCase(sLicenseType) = UCase(StandAloneOld) Then
                LicenseType = ClientLicensingModel.StandAloneLocal
            ElseIf UCase(sLicenseType) = UCase(NetworkCloud) Or UCase(sLicenseType) = UCase(NetworkCloudOld) Then
                LicenseType = ClientLicensingModel.NetworkCloud
            ElseIf UCase(sLicenseType) = UCase(Trial) Then
                LicenseType = ClientLicensingModel.Trial
            End If
            oLicenseType = LicenseType
            ' These receive the stand-alone borrow dates from the call below.
            Dim IssueDate As Date = Nothing
            Dim ExpirationDate As String = Nothing

            ' oLicenseType is passed ByRef, so each helper re-maps and overwrites it before use.
            If CheckIfLicenseIsBorrowed(oLicenseType) Then
                CheckLicense = True
                Exit Function
            End If
            If CheckIfSALicenseIsBorrowed(oLicenseType, IssueDate, ExpirationDate) Then
                CheckLicense = True
                Exit Function
            End If
            If CheckIfLicenseIsAlreadyExists(oLicenseType) Then
                CheckLicense = True
                Exit Function
            End If
            ' Network models get a second attempt online. The borrow check is repeated with a
            ' fresh cloud helper and, if that fails, the feature is checked out from the server.
            If oLicenseType = ClientLicensingModel.NetworkLocal Or oLicenseType = ClientLicensingModel.NetworkCloud Then
                If sServerID IsNot Nothing And sServerID <> "" Then
                    InstClSCloudLicense = New cCloudLicensingFuntions(sServerID)
                    If DesiredFeatureName IsNot Nothing And DesiredFeatureVersion IsNot Nothing Then
                        If CheckIfLicenseIsBorrowed(oLicenseType) Then
                            CheckLicense = True
                            Exit Function
                        End If
                        Dim ErrorMessage As String
                        If InstClSCloudLicense.AcivateOnlineAndCheckOut(DesiredFeatureName, DesiredFeatureVersion, ErrorMessage, acquiredLicense) Then
                            CheckLicense = True
                            Exit Function
                        End If

                    End If
                End If
            End If
            ' The dialog is shown through the AutoCAD modal API with the main window as owner, so
            ' it stays in front of the drawing window until closed.
            Dim FrmLO As New LicenseOptionsHyDraw(False)
            Dim LicensingDialogResults As System.Windows.Forms.DialogResult
            LicensingDialogResults = Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle, FrmLO)
            If LicensingDialogResults = System.Windows.Forms.DialogResult.OK Then
                ' OK alone is not enough; the dialog must also have left a licence in
                ' acquiredLicense.
                If acquiredLicense IsNot Nothing Then
                    CheckLicense = True
                    Exit Function
                End If
            End If


            CheckLicense = False
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Returns the current time taken from the Date header of an HTTP response from a public web
    ''' server, not from the local clock. The header is parsed in the fixed "ddd, dd MMM yyyy
    ''' HH:mm:ss GMT" form with AssumeUniversal, so the result is converted to local time. Any
    ''' failure, such as no network or a different header format, falls back to DateTime.Now, so
    ''' callers always get a value.
    ''' </summary>
    Public Shared Function GetNistTime() As DateTime
        Dim ResDate As String
        Try
            Dim Request As System.Net.HttpWebRequest = System.Net.WebRequest.Create("http://www.microsoft.com")
            ' Setting Proxy to Nothing sends the request directly, bypassing any configured system
            ' proxy.
            Request.Proxy = Nothing
            ResDate = ""

            Using Response As System.Net.WebResponse = Request.GetResponse()
                ResDate = Response.Headers("date")
            End Using

            GetNistTime = DateTime.ParseExact(ResDate, "ddd, dd MMM yyyy HH:mm:ss 'GMT'", CultureInfo.InvariantCulture.DateTimeFormat, DateTimeStyles.AssumeUniversal)
        Catch
            GetNistTime = DateTime.Now
        End Try
    End Function
    ''' <summary>
    ''' Revalidates the licence before a command runs, and returns False at once unless an earlier
    ''' acquisition left a licensing object with a licence manager. It then creates a new licensing
    ''' object, resets the manager for network models and reacquires the feature. Trial takes it
    ''' from the licence manager directly; other models use AcquireLicense, which can fill
    ''' strErrorMsg. If nothing is acquired it falls back to CheckLicense, which shows the options
    ''' dialog when it fails; then it returns False.
    ''' </summary>
    Public Function CheckLicenseOnCommandRun(ByRef strErrorMsg As String) As Boolean
        CheckLicenseOnCommandRun = False
        Try
#If DEBUG Then
            Debugger.Launch()
#End If
            Try
                If licensing IsNot Nothing AndAlso licensing.LicenseManager IsNot Nothing Then
                Else
                    Exit Function
                End If
            Catch ex As Exception

            End Try
            licensing = cCloudLicensingFuntions.GetNewLicensing()
            If oLicenseType = ClientLicensingModel.NetworkLocal Or oLicenseType = ClientLicensingModel.NetworkCloud Then
                ' Only network models have their licence manager reset before reacquiring;
                ' stand-alone and trial keep theirs.
                licensing.LicenseManager.Reset()
            End If
            writelog("CheckLicenseOnCommandRun " & oLicenseType.ToString())
            Try
                If IsTrialLicense Then
                    writelog("CheckLicenseOnCommandRun IsTrialLicense " & IsTrialLicense.ToString)
                    ' Trial licences bypass AcquireLicense and are taken straight from the licence
                    ' manager, and their expiration is logged.
                    acquiredLicense = DirectCast(licensing.LicenseManager, FlxDotNetClient.ILicenseAcquisition).Acquire(DesiredFeatureName, DesiredFeatureVersion)
                    writelog(DirectCast(acquiredLicense, FlxDotNetClient.IExtendedLicensingAttributes).Expiration.ToString)
                Else
                    acquiredLicense = cCloudLicensingFuntions.AcquireLicense(DesiredFeatureName, DesiredFeatureVersion, licensing, strErrorMsg)
                End If
            Catch ex As Exception
                ' Acquisition errors are logged and swallowed so the fallback below still runs
                ' with acquiredLicense possibly Nothing.
                writelog("Exception CheckLicenseOnCommandRun" & ex.Message)
            End Try

            If acquiredLicense Is Nothing Then
                ' CheckLicense shows its own options dialog when it fails, and the method returns
                ' False.
                If CheckLicense() = False Then
                    Exit Function
                End If
            End If


            ' Reached either after a successful reacquisition or after the fallback CheckLicense
            ' succeeded.
            CheckLicenseOnCommandRun = True

            Finalize()
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Checks the held licence back in to the server and, for network models, resets the licence
    ''' manager; returns True only when the check-in succeeds. Stand-alone licences are never
    ''' returned here, and the method returns False for them. CalledOnTerminate is passed through to
    ''' CheckIn. InstClSCloudLicense must already exist from an earlier check call.
    ''' </summary>
    Public Function ReturnLicnese(ByRef LicenseType As ClientLicensingModel, ByVal CalledOnTerminate As Boolean) As Boolean

        writelog("ReturnLicnese")
        If UCase(sLicenseType) = UCase(NetworkLocal) Or UCase(sLicenseType) = UCase(NetworkLocalOld) Then
            LicenseType = ClientLicensingModel.NetworkLocal
        ElseIf UCase(sLicenseType) = UCase(StandAlone) Or UCase(sLicenseType) = UCase(StandAloneOld) Then
            LicenseType = ClientLicensingModel.StandAloneLocal
        ElseIf UCase(sLicenseType) = UCase(NetworkCloud) Or UCase(sLicenseType) = UCase(NetworkCloudOld) Then
            LicenseType = ClientLicensingModel.NetworkCloud
        ElseIf UCase(sLicenseType) = UCase(Trial) Then
            LicenseType = ClientLicensingModel.Trial
        End If
        oLicenseType = LicenseType
        Dim _serverURI As String
        Dim ErrorMessage As String
        ' The server URI is built from the stored server ID and port before the stand-alone exit,
        ' though only the check-in uses it.
        _serverURI = GetURIofServer(sServerID, sPortNumber)
        If oLicenseType = ClientLicensingModel.StandAloneLocal Then Exit Function

        writelog("ReturnLicnese Start")
        If InstClSCloudLicense.CheckIn(_serverURI, licensing, DesiredFeatureName, DesiredFeatureVersion, acquiredLicense, ErrorMessage, True, True, False, CalledOnTerminate) = True Then

            If oLicenseType = ClientLicensingModel.NetworkLocal Or oLicenseType = ClientLicensingModel.NetworkCloud Then
                ' The manager is reset only after a successful check-in and only for the two
                ' network models.
                licensing.LicenseManager.Reset()
            End If


            ReturnLicnese = True
        End If
        writelog("ReturnLicnese success")

    End Function
    ''' <summary>
    ''' Warns that a stand-alone licence needs revalidation when two tests pass. The licence must
    ''' have been held for at least the yearly reactivation period minus the validation window, and
    ''' its expiry must fall within that window. For example, if ReActivateSAYearly were 365 and
    ''' SALicenseValidationTimeInDays 30, a licence issued 340 days ago and expiring in 20 days
    ''' passes both tests (340 &gt;= 335 and 21 &lt;= 30). A parse error is swallowed and no message
    ''' appears.
    ''' </summary>
    Private Overloads Function ShowValidationMessageForSABorrowedLicense(ByVal IssueDate As DateTime, ByVal ExpirationDate As String)
        Try
            Dim ExpireDateSA As DateTime = DateTime.Parse(ExpirationDate)
            If DateAndTime.Now.Subtract(IssueDate).Days >= (HyDrawLicenseManagerSettings.Common.ReActivateSAYearly - HyDrawLicenseManagerSettings.Common.SALicenseValidationTimeInDays) And ExpireDateSA.Subtract(DateAndTime.Now).Days + 1 <= HyDrawLicenseManagerSettings.Common.SALicenseValidationTimeInDays Then
                MsgBox(ResManager.GetString("HydrawcadLicenseRevalidationIsRequiredPleaseConnectYourMachineToInternetOtherwiseHydrawcadLicenseWillStopWorkingAfter") & " " & Format(Convert.ToDateTime(ExpireDateSA.ToString()).Date, GetLocalDateFormat) & ResManager.GetString("AS4"), , MsgBoxCaption)
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Declared here but initialised as a field, so it is ready before the constructor body runs
    ''' CopyTemplateFile, which reads the culture from it.
    ''' </summary>
    Dim ResManager As New VestLocalization.ResManager
    ''' <summary>
    ''' Shows expiry warnings for a stand-alone licence based on the shared FinalExpirationSA. When
    ''' that text equals the localised "Permanent" word, ignoring case and surrounding spaces, it
    ''' uses ExpirationSAPerpetual instead, with server-sync wording. Any error, including a missing
    ''' or unparseable date, ends the method silently.
    ''' </summary>
    Public Function ShowValidationMesageForSALicense(IssueDate As Date, ExpirationDate As String)
        Try
            If FinalExpirationSA.ToLower.Trim <> ResManager.GetString("Permanent").ToLower.Trim Then
                Dim ExpireDateSA As Date = Nothing
                If (FinalExpirationSA) IsNot Nothing Then
                    ExpireDateSA = DateTime.Parse(FinalExpirationSA)
                Else
                    Exit Function
                End If
                ' TimeSpan.Days truncates toward zero, so this branch needs at least one full day
                ' past the expiry time. A licence that lapsed a few hours ago still reaches the
                ' else branch.
                If ExpireDateSA.Subtract(DateAndTime.Now).Days < 0 Then
                    MsgBox(ResManager.GetString("YourHyDrawCADLicenseHasExpiredContactYourAccountsPayableToRenewYourLicenseContactSupportcymerocomForMoreInformation"), MsgBoxStyle.Critical, MsgBoxCaption)
                Else
                    Dim intRemainingDays As Int16
                    ' One is added so a licence ending later today counts as 1 day. For example,
                    ' an expiry 6 days and 3 hours away gives Days 6 and intRemainingDays 7.
                    intRemainingDays = ExpireDateSA.Subtract(DateAndTime.Now).Days + 1
                    ' A warning appears only when the count exactly equals a configured threshold,
                    ' so each warning shows on a single day and days between thresholds show
                    ' nothing. The first threshold uses an information icon and the later ones a
                    ' critical icon.
                    If intRemainingDays = HyDrawLicenseManagerSettings.Common.CloudFirstLicenseValidationTimeInDays Then
                        MsgBox(ResManager.GetString("YourHyDrawCADLicenseWillExpireIn") & " " & intRemainingDays & " " & ResManager.GetString("days") & vbCrLf & vbCrLf & ResManager.GetString("ToAvoidInterruptionInServicePleaseEnsureYourRenewalIsInProgressContactSupportcymerocomForMoreInformation"), MsgBoxStyle.Information, MsgBoxCaption)
                    ElseIf intRemainingDays = HyDrawLicenseManagerSettings.Common.CloudSecondLicenseValidationTimeInDays Then
                        MsgBox(ResManager.GetString("YourHyDrawCADLicenseWillExpireIn") & " " & intRemainingDays & " " & ResManager.GetString("days") & vbCrLf & vbCrLf & ResManager.GetString("ToAvoidInterruptionInServicePleaseEnsureYourRenewalIsInProgressContactSupportcymerocomForMoreInformation"), MsgBoxStyle.Critical, MsgBoxCaption)
                    ElseIf intRemainingDays = HyDrawLicenseManagerSettings.Common.CloudThirdLicenseValidationTimeInDays Then
                        MsgBox(ResManager.GetString("YourHyDrawCADLicenseWillExpireIn") & " " & intRemainingDays & " " & ResManager.GetString("days") & vbCrLf & vbCrLf & ResManager.GetString("ToAvoidInterruptionInServicePleaseEnsureYourRenewalIsInProgressContactSupportcymerocomForMoreInformation"), MsgBoxStyle.Critical, MsgBoxCaption)
                    ElseIf intRemainingDays = HyDrawLicenseManagerSettings.Common.CloudFourthLicenseValidationTimeInDays Then
                        MsgBox(ResManager.GetString("YourHyDrawCADLicenseWillExpireTodayToAvoidInterruptionInServicePleaseEnsureYourRenewalIsInProgressContactSupportcymerocomForMoreInformation"), MsgBoxStyle.Critical, MsgBoxCaption)
                    ElseIf intRemainingDays <= 0 Then
                        MsgBox(ResManager.GetString("YourHyDrawCADLicenseHasExpiredContactYourAccountsPayableToRenewYourLicenseContactSupportcymerocomForMoreInformation"), MsgBoxStyle.Critical, MsgBoxCaption)
                    End If
                End If
            Else
                ' Permanent licences take their date from ExpirationSAPerpetual. Their warnings
                ' start at the second threshold and are worded about server synchronisation.
                Dim ExpireDateSA As Date = Nothing
                If (ExpirationSAPerpetual) IsNot Nothing Then
                    ExpireDateSA = DateTime.Parse(ExpirationSAPerpetual)
                Else
                    Exit Function
                End If
                If ExpireDateSA.Subtract(DateAndTime.Now).Days < 0 Then
                    MsgBox(ResManager.GetString("YourHyDrawCADLicenseHasExpiredContactYourAccountsPayableToRenewYourLicenseContactSupportcymerocomForMoreInformation"), MsgBoxStyle.Critical, MsgBoxCaption)
                Else
                    Dim intRemainingDays As Int16
                    intRemainingDays = ExpireDateSA.Subtract(DateAndTime.Now).Days + 1
                    If intRemainingDays = HyDrawLicenseManagerSettings.Common.CloudSecondLicenseValidationTimeInDays Then
                        MsgBox(ResManager.GetString("TheVESTNetworkLicenseManagerOnTheServerHasNotRecentlySyncedToFlexNetPleaseConnectToTheInternetToSyncToFlexNetYourHyDrawCADLicensesWillStopWorkingIn") & " " & intRemainingDays & ResManager.GetString("DaysIfTheServerDoesNotSyncToFlexNet"), MsgBoxStyle.Critical, MsgBoxCaption)
                    ElseIf intRemainingDays = HyDrawLicenseManagerSettings.Common.CloudThirdLicenseValidationTimeInDays Then
                        MsgBox(ResManager.GetString("TheVESTNetworkLicenseManagerOnTheServerHasNotRecentlySyncedToFlexNetPleaseConnectToTheInternetToSyncToFlexNetYourHyDrawCADLicensesWillStopWorkingIn") & " " & intRemainingDays & ResManager.GetString("DaysIfTheServerDoesNotSyncToFlexNet"), MsgBoxStyle.Critical, MsgBoxCaption)
                    ElseIf intRemainingDays = HyDrawLicenseManagerSettings.Common.CloudFourthLicenseValidationTimeInDays Then
                        MsgBox(ResManager.GetString("TheVESTNetworkLicenseManagerOnTheServerHasNotRecentlySyncedToFlexNetPleaseConnectToTheInternetToSyncToFlexNetYourHyDrawCADLicensesWillStopWorkingTodayIfTheServerDoesNotSyncToFlexNet"), MsgBoxStyle.Critical, MsgBoxCaption)
                    ElseIf intRemainingDays <= 0 Then
                        MsgBox(ResManager.GetString("YourHyDrawCADLicenseHasExpiredContactYourAccountsPayableToRenewYourLicenseContactSupportcymerocomForMoreInformation"), MsgBoxStyle.Critical, MsgBoxCaption)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' When the stand-alone licence is older than the monthly renewal period, it checks the current
    ''' licence in and checks it out again online. A failed or throwing first checkout is retried
    ''' once. IsReturnSuccess reports the check-in, and IsGetSuccess is True only when the checkout
    ''' succeeded and acquiredLicense is set. The server ID comes from a fresh CUtility rather than
    ''' the stored sServerID.
    ''' </summary>
    Public Function ReturnAndBorrowSALicense(LicenseType As ClientLicensingModel, Optional ByRef IssueDateSA As Date = Nothing, Optional ByRef IsReturnSuccess As Boolean = False,
                              Optional ByRef IsGetSuccess As Boolean = False) As Boolean

        Dim ErrorMessage As String

        If IsMonthlyRenewalRequiredForSALicense(IssueDateSA) Then
            Dim _serverURI As String
            Dim CUtilObj = New CUtility
            Dim SCloudLicense = New cCloudLicensingFuntions(CUtilObj.ServerID)
            _serverURI = GetCLServerURI(CUtilObj.ServerID)
            ' ReturnSuccess and Success are not locals, so this renewal's outcome stays in them
            ' after the method ends.
            ReturnSuccess = SCloudLicense.CheckIn(_serverURI, licensing, DesiredFeatureName, DesiredFeatureVersion, acquiredLicense, ErrorMessage, True, False, False, True)
            IsReturnSuccess = ReturnSuccess
            If ReturnSuccess Then
                ' The held licence is cleared before checkout, so IsGetSuccess depends only on a
                ' licence present after this renewal's checkout.
                acquiredLicense = Nothing
                Try
                    Success = SCloudLicense.AcivateOnlineAndCheckOut(DesiredFeatureName, DesiredFeatureVersion, ErrorMessage, Nothing)
                Catch ex As Exception
                End Try
                If Success = False Then
                    acquiredLicense = Nothing
                    Success = SCloudLicense.AcivateOnlineAndCheckOut(DesiredFeatureName, DesiredFeatureVersion, ErrorMessage, Nothing)
                End If

                If Success = True AndAlso acquiredLicense IsNot Nothing Then
                    IsGetSuccess = True
                End If
            End If
            CUtilObj = Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns True only when strictly more than ReActivateSAMonthly whole days have passed since
    ''' the issue date, and otherwise the default False. For example, with a monthly value of 30, 30
    ''' days gives False and 31 gives True.
    ''' </summary>
    Private Function IsMonthlyRenewalRequiredForSALicense(ByVal IssueDateSA As DateTime) As Boolean
        If Not (String.IsNullOrEmpty(IssueDateSA)) Then
            If DateAndTime.Now.Subtract(IssueDateSA).Days > HyDrawLicenseManagerSettings.Common.ReActivateSAMonthly Then
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads the cloud licence expiry for the desired version and stores it in the shared
    ''' FinalExpirationSA, so ShowValidationMesageForSALicense sees the same value when called
    ''' afterwards. It then shows the matching warning, using the same day arithmetic and thresholds
    ''' as that method. A missing expiry ends the method without a message, and errors are
    ''' swallowed.
    ''' </summary>
    Public Sub ShowValidationMesageForCloudLicense()
        Try
            Dim CloudLicense As New cCloudLicensingFuntions(sServerID)
            FinalExpirationSA = CloudLicense.GetExpirationDateCloudLocal(DesiredFeatureVersion)

            Dim ExpireDateSA As Date = Nothing
            If FinalExpirationSA IsNot Nothing Then
                ' DateTime.Parse uses the current culture, so the expiry text must be in a form
                ' that culture accepts.
                ExpireDateSA = DateTime.Parse(FinalExpirationSA)
            Else
                Exit Sub
            End If

            If ExpireDateSA.Subtract(DateAndTime.Now).Days < 0 Then
                MsgBox("Your HyDrawCAD License has expired." & vbCrLf & vbCrLf & "Contact your accounts payable to renew your license." & vbCrLf & "Contact support@fabrikam.example for more information.", MsgBoxStyle.Critical, MsgBoxCaption)
            Else
                Dim intRemainingDays As Int16
                intRemainingDays = ExpireDateSA.Subtract(DateAndTime.Now).Days + 1

                If intRemainingDays = HyDrawLicenseManagerSettings.Common.CloudFirstLicenseValidationTimeInDays Then
                    MsgBox("Your HyDrawCAD License will expire in " & intRemainingDays & " " & ResManager.GetString("days") & vbCrLf & vbCrLf & "To avoid interruption in service, please ensure your renewal is in progress." & vbCrLf & "Contact support@fabrikam.example for more information.", MsgBoxStyle.Information, MsgBoxCaption)
                ElseIf intRemainingDays = HyDrawLicenseManagerSettings.Common.CloudSecondLicenseValidationTimeInDays Then
                    MsgBox("Your HyDrawCAD License will expire in " & intRemainingDays & " " & ResManager.GetString("days") & vbCrLf & vbCrLf & "To avoid interruption in service, please ensure your renewal is in progress." & vbCrLf & "Contact support@fabrikam.example for more information.", MsgBoxStyle.Critical, MsgBoxCaption)
                ElseIf intRemainingDays = HyDrawLicenseManagerSettings.Common.CloudThirdLicenseValidationTimeInDays Then
                    MsgBox("Your HyDrawCAD License will expire in " & intRemainingDays & " " & ResManager.GetString("days") & vbCrLf & vbCrLf & "To avoid interruption in service, please ensure your renewal is in progress." & vbCrLf & "Contact support@fabrikam.example for more information.", MsgBoxStyle.Critical, MsgBoxCaption)
                ElseIf intRemainingDays = HyDrawLicenseManagerSettings.Common.CloudFourthLicenseValidationTimeInDays Then
                    MsgBox("Your HyDrawCAD License will expire today." & vbCrLf & vbCrLf & "To avoid interruption in service, please ensure your renewal is in progress." & vbCrLf & "Contact support@fabrikam.example for more information.", MsgBoxStyle.Critical, MsgBoxCaption)
                ElseIf intRemainingDays <= 0 Then
                    MsgBox("Your HyDrawCAD License has expired." & vbCrLf & vbCrLf & "Contact your accounts payable to renew your license." & vbCrLf & "Contact support@fabrikam.example for more information.", MsgBoxStyle.Critical, MsgBoxCaption)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' For the stand-alone and network-cloud models, the serial number is the server ID from
    ''' CUtility. Otherwise it is the second comma-separated field of the held licence's vendor
    ''' string; for example, "x,y,z" yields "y". With no licence, fewer than two fields or any
    ''' error, it returns an empty string.
    ''' </summary>
    Public ReadOnly Property LicenseSerialNumber() As String
        Get
            Try
                If oLicenseType = ClientLicensingModel.StandAloneLocal Or oLicenseType = ClientLicensingModel.NetworkCloud Then
                    Dim CUtilObj = New CUtility
                    Return CUtilObj.ServerID
                ElseIf acquiredLicense IsNot Nothing Then
                    Dim VendorString As String = DirectCast(acquiredLicense, FlxDotNetClient.IExtendedLicensingAttributes).VendorString
                    Dim Details() As String = Nothing
                    Details = VendorString.Split(",".ToCharArray)
                    Return Details(1)

                End If
            Catch ex As Exception

            End Try
            Return ""
        End Get

    End Property
    ''' <summary>
    ''' True only for the Trial model; any other model returns the default False.
    ''' </summary>
    ReadOnly Property IsTrialLicense As Boolean
        Get
            If oLicenseType = ClientLicensingModel.Trial Then
                Return True
            End If
        End Get
    End Property
    ''' <summary>
    ''' Set by Dispose so that repeated calls skip the cleanup block.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls


#Region "IDisposable Support"
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing here holds resources that need releasing, so disposal only marks the object as
        ' disposed.
        If Not Me.disposedValue Then
            If disposing Then
                ' Dispose managed state (managed objects).

            End If

        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    ''' <summary>
    ''' Captures licence settings from CUtility and the common settings, then calls SetProtocol and
    ''' installs the templates. Every check method reads the shared feature name, version and
    ''' caption set here, so construction must come before any check.
    ''' </summary>
    Public Sub New()
        Dim objUtility As New CUtility
        sLicenseType = objUtility.LicenseType
        DesiredFeatureName = HyDrawLicenseManagerSettings.Common.DesiredFeatureName
        DesiredFeatureVersion = HyDrawLicenseManagerSettings.Common.DesiredFeatureVersion
        MsgBoxCaption = HyDrawLicenseManagerSettings.Common.MsgBoxCaption
        sServerID = objUtility.ServerID
        sPortNumber = objUtility.LockServerPort
        ' The stand-alone borrow interval is set to the yearly reactivation period.
        BorrowIntervalSA = HyDrawLicenseManagerSettings.Common.ReActivateSAYearly
        SetProtocol()
        CopyTemplateFile()
    End Sub
    ''' <summary>
    ''' Installs the bundled drawing templates into a per-user local application data folder. It
    ''' uses the Italian set when the current culture is it-IT and the English set otherwise. Each
    ''' file is written only if missing, so templates the user has edited are kept. Any error
    ''' silently stops the remaining copies.
    ''' </summary>
    Private Sub CopyTemplateFile()
        Try

            Dim strHyDrawTemplatedir As String = String.Empty

            If (ResManager.GetCurrentCulture().ToString() = "it-IT") Then
                strHyDrawTemplatedir = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Fabrikam\HyDraw CAD 2022\R2022\ita\Template"

            Else
                strHyDrawTemplatedir = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Fabrikam\HyDraw CAD 2022\R2022\enu\Template"
            End If


            ' The folder must exist before the writes below, since WriteAllBytes does not create
            ' directories.
            If Not System.IO.Directory.Exists(strHyDrawTemplatedir) Then
                System.IO.Directory.CreateDirectory(strHyDrawTemplatedir)

            End If
            If ResManager.GetCurrentCulture().ToString() = "it-IT" Then
                If Not System.IO.File.Exists(strHyDrawTemplatedir & "\Hydraw.dwt") Then
                    ' In the Italian set, the general, ISO and metric templates all come from the
                    ' same metric resource; only the imperial template differs.
                    System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\Hydraw.dwt", My.Resources.HyDraw_Metric_IT)
                End If
                If Not System.IO.File.Exists(strHyDrawTemplatedir & "\Hydrawiso.dwt") Then
                    System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\Hydrawiso.dwt", My.Resources.HyDraw_Metric_IT)
                End If
                If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Metric.dwt") Then
                    System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Metric.dwt", My.Resources.HyDraw_Metric_IT)
                End If
                If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Imperial.dwt") Then
                    System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Imperial.dwt", My.Resources.HyDraw_Imperial_IT)
                End If
            Else
                If Not System.IO.File.Exists(strHyDrawTemplatedir & "\Hydraw.dwt") Then
                    System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\Hydraw.dwt", My.Resources.HyDraw)
                End If
                If Not System.IO.File.Exists(strHyDrawTemplatedir & "\Hydrawiso.dwt") Then
                    System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\Hydrawiso.dwt", My.Resources.HyDrawiso)
                End If

                If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Imperial.dwt") Then
                    System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Imperial.dwt", My.Resources.HyDraw_Imperial)
                End If
                If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Metric.dwt") Then
                    System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Metric.dwt", My.Resources.HyDraw_Metric)
                End If
            End If
            ' Title block templates come from the same resources for every culture; only the
            ' target folder changes.
            If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Title Block A Size.dwt") Then
                System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Title Block A Size.dwt", My.Resources.HyDraw_Title_Block_A_Size)
            End If
            If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Title Block B Size.dwt") Then
                System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Title Block B Size.dwt", My.Resources.HyDraw_Title_Block_B_Size)
            End If
            If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Title Block C Size.dwt") Then
                System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Title Block C Size.dwt", My.Resources.HyDraw_Title_Block_C_Size)
            End If
            If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Title Block D Size.dwt") Then
                System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Title Block D Size.dwt", My.Resources.HyDraw_Title_Block_D_Size)
            End If
            If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Title Block E Size.dwt") Then
                System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Title Block E Size.dwt", My.Resources.HyDraw_Title_Block_E_Size)
            End If
            If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Title Block F Size.dwt") Then
                System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Title Block F Size.dwt", My.Resources.HyDraw_Title_Block_F_Size)
            End If
            If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Title Block A0 Size.dwt") Then
                System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Title Block A0 Size.dwt", My.Resources.HyDraw_Title_Block_A0_Size)
            End If
            If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Title Block A1 Size.dwt") Then
                System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Title Block A1 Size.dwt", My.Resources.HyDraw_Title_Block_A1_Size)
            End If
            If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Title Block A2 Size.dwt") Then
                System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Title Block A2 Size.dwt", My.Resources.HyDraw_Title_Block_A2_Size)
            End If
            If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Title Block A3 Size.dwt") Then
                System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Title Block A3 Size.dwt", My.Resources.HyDraw_Title_Block_A3_Size)
            End If
            If Not System.IO.File.Exists(strHyDrawTemplatedir & "\HyDraw Title Block A4 Size.dwt") Then
                System.IO.File.WriteAllBytes(strHyDrawTemplatedir & "\HyDraw Title Block A4 Size.dwt", My.Resources.HyDraw_Title_Block_A4_Size)
            End If
        Catch ex As Exception

        End Try

    End Sub
End Class
