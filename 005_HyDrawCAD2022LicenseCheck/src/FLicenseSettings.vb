Imports System.IO
Imports FlxDotNetClient
Imports HyDrawLicenseManagerSettings.ClsCommonLicensing


''' <summary>
''' Licensing settings form whose state flows one way on open: Load calls ReadSettings, which
''' maps the stored license type into the shared oLicenseType. GetLicenseInformation then
''' queries licensing and fills expiry and borrow state, the capability preview fills
''' FeatureCount and FeatureCountAvailable, and SetControls picks the per-type layout. Shared
''' members such as oLicenseType, acquiredLicense, licensing, IsBorrow and FirstTime are read
''' and written by many of these methods, so the call order matters.
''' </summary>
Public Class FLicenseSettings
    ''' <summary>
    ''' Helper used for all licensing calls; it is replaced in GetLicenseInformation, in the
    ''' borrow path and in cmdReturnLicenseSA_Click. The date picker mouse handlers call it
    ''' directly, so they rely on GetLicenseInformation having assigned it during Load.
    ''' </summary>
    Dim InstCLSCloudLicensing As cCloudLicensingFuntions
    Dim ResManager As New VestLocalization.ResManager
    ''' <summary>
    ''' Written by the KeyDown handler and read by the KeyPress handler that follows it, because
    ''' KeyPressEventArgs carries only a character, not a Keys value.
    ''' </summary>
    Public KeyPressKeyCode As Keys
    ''' <summary>
    ''' Seeded in the constructor from CUtility.ServerID; ReadSettings falls back to My.Settings
    ''' only when it is Nothing or empty.
    ''' </summary>
    Dim ServerID As String
    ''' <summary>
    ''' Seeded from CUtility.LockServerPort; ReadSettings replaces it only when it is Nothing,
    ''' so an empty string is kept and shown as an empty port.
    ''' </summary>
    Dim PortNumber As String
    ''' <summary>
    ''' Set to True by SetControls, ChangeLicenseTypeClick and cmdReturnLicenseSA_Click when
    ''' RunFromHyDraw is set and the license is not active, at the same time ButtonClose gets
    ''' the exit text; it is public so it can be read from outside the form.
    ''' </summary>
    Public IsExitHyDraw As Boolean = False
    ''' <summary>
    ''' String form of the license type. The constructor seeds it, and ResetLicensetype sets it
    ''' to empty. An empty value is not Nothing, so ReadSettings keeps it, maps it to Trial, and
    ''' SetControls then shows the machine-lock N/A layout instead of the trial one.
    ''' </summary>
    Private LicenseType As String
    ''' <summary>
    ''' Set once in the constructor; it switches the layout, the Close and OK button texts, the
    ''' in-use count formula and what a successful license return does.
    ''' </summary>
    Private RunFromHyDraw As Boolean = False

    ''' <summary>
    ''' Scales a size designed at 96 DPI to the form's horizontal DPI. At 144 DPI the factor is
    ''' 144 / 96 = 1.5, so 85 becomes 127.5, which VB rounds to 128 when a caller assigns it to
    ''' an Integer width. If CreateGraphics throws, the empty catch leaves NewValue at 0, and 0
    ''' is returned.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As Form) As Double
        Dim NewValue As Double
        Try
            If CurrentForm IsNot Nothing Then
                ' Only DpiX is read, so callers that scale a Y coordinate, as the constructor
                ' does for LblRights, use the horizontal factor for both axes.
                Dim oGraphics As Graphics = CurrentForm.CreateGraphics()
                Dim ScaleFactor As Double = oGraphics.DpiX / 96.0F
                NewValue = Value * ScaleFactor
                oGraphics.Dispose()
            Else
                NewValue = Value
            End If
        Catch ex As Exception
        End Try
        Return NewValue
    End Function

    ''' <summary>
    ''' KeyDown event procedure: STORES the key code that was pressed, for the next event.
    ''' </summary>
    Private Sub LicenseManager_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' The key is only stored here; closing happens in KeyPress, which fires after KeyDown
        ' for keys that produce a character, Escape included.
        KeyPressKeyCode = e.KeyCode
    End Sub

    ''' <summary>
    ''' KeyPress event procedure: closes the form if the ESC key was pressed.
    ''' </summary>
    Private Sub LicenseManager_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        If KeyPressKeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' The borrow controls are reset before any query because GetLicenseInformation only ever
    ''' disables them, never re-enables them. The picker range is set before
    ''' GetLicenseInformation assigns DateTimePickerBorrow.Value, because a value outside
    ''' MinDate..MaxDate throws ArgumentOutOfRangeException. Any exception is swallowed, which
    ''' leaves the form partly filled with no message.
    ''' </summary>
    Private Sub LicenseManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' IsBorrow is shared and is read by SetNetworkLicUI, SetNetworkCloudLicUI and
            ' SetControls to choose the Borrow or Return text and to lock Change License, so a
            ' value left over from an earlier use of the form must be cleared.
            cCloudLicensingFuntions.IsBorrow = False
            lblBorrowAllow.Visible = False
            DateTimePickerBorrow.Enabled = True
            cmdGetBorrow.Enabled = True
            Application.EnableVisualStyles()
            Dim pdetails As Tuple(Of String, String, String) = GetProductDetails()
            TxtProductName.Text = pdetails.Item1
            TxtBuildNumber.Text = pdetails.Item2
            ' This makes the first MouseEnter on the picker query the server once to refine
            ' MaxDate.
            FirstTime = True
            SetProtocol()
            DateTimePickerBorrow.MinDate = Date.Today
            ' The last selectable day is today plus MaxBorrowPeriod minus one, because
            ' cmdGetBorrow_Click counts today as a borrow day. With a period of 30, a pick 29
            ' days ahead gives (29) + 1 = 30 days, which passes its check.
            DateTimePickerBorrow.MaxDate = Date.Today.AddDays(MaxBorrowPeriod - 1)
            TxtPortOrExpDate.Text = String.Empty
            ' ReadSettings must run before GetLicenseInformation because it sets oLicenseType,
            ' on which every branch in GetLicenseInformation depends.
            ReadSettings()
            GetLicenseInformation()
            Me.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resolves server, port and license type from the fields, falling back to My.Settings and
    ''' CUtility, then converts the type string into the shared ClientLicensingModel value in
    ''' oLicenseType.
    ''' </summary>
    Private Sub ReadSettings()
        Dim oSetting As New HyDrawCAD2022_Utility.CUtility
        ' In the fallback the text box shows My.Settings.LicenseInstanceID while the field
        ' takes CUtility.ServerID, so the displayed text and ServerID can differ until
        ' GetLicenseInformation overwrites the box.
        If ServerID IsNot Nothing AndAlso ServerID <> "" Then
            txtServerName.Text = ServerID
        Else
            txtServerName.Text = My.Settings.LicenseInstanceID
            ServerID = oSetting.ServerID
        End If

        If PortNumber IsNot Nothing Then
            TxtPortOrExpDate.Text = PortNumber
        Else
            TxtPortOrExpDate.Text = My.Settings.LicenseInstancePort
            ' The stored port is assigned to CUtility.LockServerPort, and PortNumber takes
            ' whatever that property returns afterwards.
            oSetting.LockServerPort = My.Settings.LicenseInstancePort
            PortNumber = oSetting.LockServerPort
        End If
        If LicenseType Is Nothing Then
            oSetting.LicenseType = My.Settings.LicenseType
            LicenseType = oSetting.LicenseType
        End If

        ' The comparison is case-insensitive against the NetworkLocal, StandAlone and
        ' NetworkCloud names. Any other text, including an empty string, becomes Trial. Only
        ' these current names are matched here; cmdGetBorrow_Click also accepts
        ' NetworkLocalOld, StandAloneOld and NetworkCloudOld.
        If LicenseType.ToUpper.Equals(NetworkLocal.ToUpper()) Then       ' modification 20.04.2013
            oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense
        ElseIf LicenseType.ToUpper.Equals(StandAlone.ToUpper()) Then       ' modification 20.04.2013
            oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.StandAlone
        ElseIf LicenseType.ToUpper.Equals(NetworkCloud.ToUpper()) Then      ' modification 20.04.2013
            oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud
        Else
            oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.Trial
        End If
        ' Trial returns before the stand-alone adjustments and ShowPortOptions; SetControls
        ' calls ShowPortOptions later in any case.
        If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.Trial Then
            Exit Sub
        End If


        ' For a machine-locked license the server box shows the instance ID read-only and the
        ' borrow panel is hidden, since borrowing applies only to network and cloud types.
        If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.StandAlone Then
            If ServerID IsNot Nothing AndAlso ServerID <> "" Then
                txtServerName.Text = ServerID
            Else
                txtServerName.Text = My.Settings.LicenseInstanceID
            End If
            txtServerName.ReadOnly = True
            PnlBorrowLic.Visible = False
            LabelServerIPAddress.Text = ResManager.GetString("CloudLicenseServerInstanceId")  ' modification 20.04.2013
        End If
        ShowPortOptions()
    End Sub


    ''' <summary>
    ''' Main refresh, run on Load and after the license options dialog returns OK. It rereads
    ''' server and port from CUtility, builds the helper and server URI for the current
    ''' oLicenseType, fills expiry and borrow controls, and asks the server for seat counts.
    ''' Last, it calls SetControls, which needs those counts. Failures inside the expiry logic
    ''' are swallowed; other failures show a message box.
    ''' </summary>
    Private Sub GetLicenseInformation()
        Try
            Dim oSetting As New HyDrawCAD2022_Utility.CUtility
            Dim oServerID As String = oSetting.ServerID
            Dim OPortNumber As String = oSetting.LockServerPort
            ' This overwrites whatever ReadSettings put in the server box, so
            ' CUtility.ServerID is what the user finally sees.
            txtServerName.Text = oServerID
            Dim VString As String = ""
            Dim serverURI As String = ""
            ' Only NetworkLicense passes a port to GetURIofServer; stand-alone and cloud pass
            ' Nothing. Trial leaves serverURI empty, which is why the preview request is
            ' skipped for Trial further down.
            If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense Then
                InstCLSCloudLicensing = New cCloudLicensingFuntions(oServerID)
                serverURI = GetURIofServer(oServerID, OPortNumber)
            ElseIf oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.StandAlone Then
                InstCLSCloudLicensing = New cCloudLicensingFuntions(oServerID)
                serverURI = GetURIofServer(txtServerName.Text, Nothing)
            ElseIf oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then
                InstCLSCloudLicensing = New cCloudLicensingFuntions(oServerID)
                serverURI = GetURIofServer(txtServerName.Text, Nothing)
            Else
                InstCLSCloudLicensing = New cCloudLicensingFuntions("")
            End If

            Try
                ' Because And evaluates both sides, IsLicenseBorrowed is called for every
                ' license type, not just NetworkLicense; changing it to AndAlso would skip
                ' that call for the other types. IsSALicenseBorrowed in the else branch
                ' behaves the same way.
                If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense And InstCLSCloudLicensing.IsLicenseBorrowed(DesiredFeatureName, DesiredFeatureVersion, acquiredLicense) Then
                    Try
                        ' An expiry outside the picker's MinDate..MaxDate range throws, and
                        ' the catch puts the picker on MaxDate. This covers a date earlier
                        ' than today as well as one past the borrow limit.
                        DateTimePickerBorrow.Value = acquiredLicense.Expiration.Value.Date
                    Catch ex As ArgumentOutOfRangeException
                        DateTimePickerBorrow.Value = DateTimePickerBorrow.MaxDate
                    End Try
                    If acquiredLicense IsNot Nothing Then
                        If acquiredLicense.IsPerpetual = True Then
                            TxtPortOrExpDate.Text = "Permanent"
                        Else
                            ' A separate helper is built from the ServerID field, not from
                            ' oServerID, just to read the cloud/local expiration for
                            ' DesiredFeatureVersion.
                            Dim InstCLSCloudLicensing11 As New cCloudLicensingFuntions(ServerID)
                            TxtPortOrExpDate.Text = InstCLSCloudLicensing11.GetExpirationDateCloudLocal(DesiredFeatureVersion)
                        End If
                    End If
                Else
                    If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.StandAlone And InstCLSCloudLicensing.IsSALicenseBorrowed(DesiredFeatureName, DesiredFeatureVersion, acquiredLicense, Date.MinValue, Nothing) Then
                        TxtPortOrExpDate.Text = FinalExpirationSA
                    Else
                        If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.Trial Then
                            ' Trial shows the date returned by AddTrialLicense as two-digit
                            ' day, abbreviated month name and four-digit year.
                            Dim trialTime As Date = InstCLSCloudLicensing.AddTrialLicense
                            TxtPortOrExpDate.Text = Format(trialTime, "dd-MMM-yyyy")
                        Else
                            ' The expiry string has three outcomes. The localized Permanent
                            ' text and an empty string are shown unchanged. Anything else must
                            ' match dd-MM-yyyy exactly, in the invariant culture, and is shown
                            ' in GetLocalDateFormat. A string in any other form throws
                            ' FormatException, which the inner catch swallows; the rest of
                            ' this block is skipped, but the count request still runs.
                            Dim ExpiredDate As String = InstCLSCloudLicensing.GetSAExpiredDate(DesiredFeatureName, DesiredFeatureVersion, Nothing)
                            If ExpiredDate = ResManager.GetString("Permanent") Or ExpiredDate = "" Then
                                TxtPortOrExpDate.Text = ExpiredDate
                            Else
                                Dim LocalExpiredDate = DateTime.ParseExact(ExpiredDate, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture)
                                Dim FmtLocalExpiredDate = Format(LocalExpiredDate, GetLocalDateFormat)
                                TxtPortOrExpDate.Text = FmtLocalExpiredDate.ToString
                            End If
                        End If
                        ' Cloud licenses reach this block after the common expiry display
                        ' above, because they fall through the borrowed and stand-alone tests.
                        If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then  ' modification 25.04.2013
                            ' With no acquired license nothing further is set, so the borrow
                            ' controls keep the enabled state Load gave them.
                            If acquiredLicense Is Nothing Then
                            Else
                                ' The borrowable case moves the picker to the license expiry,
                                ' clamped as before, enables Borrow and re-displays the expiry
                                ' with the same three-outcome rule.
                                If InstCLSCloudLicensing.CanNetworkLicenseBorrowed(DesiredFeatureName, DesiredFeatureVersion, acquiredLicense) Then
                                    Try
                                        DateTimePickerBorrow.Value = acquiredLicense.Expiration.Value.Date
                                    Catch ex As ArgumentOutOfRangeException
                                        DateTimePickerBorrow.Value = DateTimePickerBorrow.MaxDate
                                    End Try
                                    lblBorrowAllow.Visible = False
                                    cmdGetBorrow.Enabled = True
                                    Dim ExpiredDate As String = InstCLSCloudLicensing.GetSAExpiredDate(DesiredFeatureName, DesiredFeatureVersion, Nothing)
                                    If ExpiredDate = ResManager.GetString("Permanent") Or ExpiredDate = "" Then
                                        TxtPortOrExpDate.Text = ExpiredDate
                                    Else
                                        Dim LocalExpiredDate = DateTime.ParseExact(ExpiredDate, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture)
                                        Dim FmtLocalExpiredDate = Format(LocalExpiredDate, GetLocalDateFormat)
                                        TxtPortOrExpDate.Text = FmtLocalExpiredDate.ToString
                                    End If
                                    ' An empty expiry is replaced by NA in red, overriding the
                                    ' empty text just assigned.
                                    If ExpiredDate = "" Then
                                        TxtPortOrExpDate.Text = "NA"
                                        TxtPortOrExpDate.ForeColor = Color.Red
                                    End If
                                Else
                                    ' When CanNetworkLicenseBorrowed says no, the decision
                                    ' falls to trusted storage. An empty cloud feature
                                    ' collection still offers borrowing; a non-empty one shows
                                    ' the not-allowed label and locks the picker and button.
                                    If licensing.LicenseManager.GetTrustedStorageFeatureCollection(LicenseServerInstance.Cloud, True).Count = 0 Then
                                        lblBorrowAllow.Visible = False
                                        cmdGetBorrow.Enabled = True
                                        ' The clamp is done by comparison here instead of by
                                        ' catching the exception, and the full Expiration
                                        ' value, time included, is assigned rather than its
                                        ' Date part.
                                        If acquiredLicense.Expiration.Value > DateTimePickerBorrow.MaxDate Then
                                            DateTimePickerBorrow.Value = DateTimePickerBorrow.MaxDate
                                        Else
                                            DateTimePickerBorrow.Value = acquiredLicense.Expiration.Value
                                        End If

                                        Dim ExpiredDate As String = InstCLSCloudLicensing.GetSAExpiredDate(DesiredFeatureName, DesiredFeatureVersion, Nothing)
                                        If ExpiredDate = ResManager.GetString("Permanent") Or ExpiredDate = "" Then
                                            TxtPortOrExpDate.Text = ExpiredDate
                                        Else
                                            Dim LocalExpiredDate = DateTime.ParseExact(ExpiredDate, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture)
                                            Dim FmtLocalExpiredDate = Format(LocalExpiredDate, GetLocalDateFormat)
                                            TxtPortOrExpDate.Text = FmtLocalExpiredDate.ToString
                                        End If
                                        If ExpiredDate = "" Then
                                            TxtPortOrExpDate.Text = "NA"
                                            TxtPortOrExpDate.ForeColor = Color.Red
                                        End If
                                    Else
                                        ' The disabled state resets the picker to today before
                                        ' disabling it, so the greyed control never shows a
                                        ' stale borrow date.
                                        lblBorrowAllow.Text = "*" & ResManager.GetString("BorrowIsNotAllowedForThisCloudLicenseServerInstanceId")
                                        lblBorrowAllow.Visible = True
                                        DateTimePickerBorrow.Value = Date.Today
                                        DateTimePickerBorrow.Enabled = False
                                        cmdGetBorrow.Enabled = False
                                        TxtPortOrExpDate.ForeColor = Color.Black
                                    End If
                                End If


                            End If
                        End If


                        ' This runs only for a network license that IsLicenseBorrowed did not
                        ' report as borrowed. A vendor string that contains ALLOW_BORROW:FALSE
                        ' in any letter case, for example "id,allow_borrow:false", disables
                        ' borrowing.
                        If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense Then  ' modification 25.04.2013
                            If Not acquiredLicense Is Nothing Then
                                If acquiredLicense.VendorString.ToUpperInvariant().Contains("ALLOW_BORROW:FALSE") Then
                                    lblBorrowAllow.Text = "*" & ResManager.GetString("BorrowIsNotAllowedForThisNetworkLicenseServer")
                                    lblBorrowAllow.Visible = True
                                    DateTimePickerBorrow.Value = Date.Today
                                    DateTimePickerBorrow.Enabled = False
                                    cmdGetBorrow.Enabled = False
                                    TxtPortOrExpDate.ForeColor = Color.Black
                                End If
                            Else
                                ' With no acquired network license the same test as for cloud
                                ' applies: CanNetworkLicenseBorrowed first, then whether
                                ' trusted storage holds any cloud features.
                                If InstCLSCloudLicensing.CanNetworkLicenseBorrowed(DesiredFeatureName, DesiredFeatureVersion, acquiredLicense) Then
                                    lblBorrowAllow.Visible = False
                                    cmdGetBorrow.Enabled = True
                                Else
                                    If licensing.LicenseManager.GetTrustedStorageFeatureCollection(LicenseServerInstance.Cloud, True).Count = 0 Then
                                        lblBorrowAllow.Visible = False
                                        cmdGetBorrow.Enabled = True
                                    Else
                                        lblBorrowAllow.Text = "*" & ResManager.GetString("BorrowIsNotAllowedForThisNetworkLicenseServer")
                                        lblBorrowAllow.Visible = True
                                        DateTimePickerBorrow.Value = Date.Today
                                        DateTimePickerBorrow.Enabled = False
                                        cmdGetBorrow.Enabled = False
                                        TxtPortOrExpDate.ForeColor = Color.Black
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
            ' Trial is excluded because serverURI was never set for it.
            If oLicenseType <> HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.Trial Then
                SendCapabilityRequestForPreview(serverURI)
            End If
            ' SetControls must come after the preview request, because the per-type layout
            ' methods copy FeatureCount and FeatureCountAvailable into the count boxes.
            SetControls()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, MsgBoxCaption)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the shared licensing object and zeroes both counts before asking the server, so
    ''' the counts SetControls shows are whatever the request leaves in those fields. On failure
    ''' the count boxes show 0 and the request is tried once more with the last flag False, with
    ''' any error from that second try ignored. Then the original exception is shown through
    ''' HandleException.
    ''' </summary>
    Private Sub SendCapabilityRequestForPreview(ServerURI As String)
        Dim oIgnoreWarnings As Boolean = False ' added for CR 348
        Dim VString As String = Nothing
        Dim sResponseM As String
        Try
            ' The new licensing instance is the one later used by CheckIn, by the trusted
            ' storage queries and by the in-use count check.
            licensing = cCloudLicensingFuntions.GetNewLicensing
            FeatureCount = "0"
            FeatureCountAvailable = "0"
            InstCLSCloudLicensing.SendCapabilityRequestForPreview(ServerURI, licensing, DesiredFeatureName, DesiredFeatureVersion, VString, False, False, oIgnoreWarnings)  ' modification 20.04.2013
        Catch ex As Exception
            TxtTotalLicense.Text = "0"
            TxtLicenseInUse.Text = "0"
            Try
                InstCLSCloudLicensing.SendCapabilityRequestForPreview(ServerURI, licensing, DesiredFeatureName, DesiredFeatureVersion, sResponseM, False, False, False)  ' Added for CORE-906
            Catch ex1 As Exception
            End Try

            MsgBox(cCloudLicensingFuntions.HandleException(ex, "", False), MsgBoxStyle.OkOnly, MsgBoxCaption)
        End Try

    End Sub
    ''' <summary>
    ''' Lays out the network license view. The port comes from CUtility.LockServerPort, and the
    ''' borrow button text and label follow the shared IsBorrow flag. lblBorrowAllow is already
    ''' visible when GetLicenseInformation found borrowing not allowed, and in that case the
    ''' picker stays disabled, so this method must run after it.
    ''' </summary>
    Private Sub SetNetworkLicUI()
        Dim oSetting As New HyDrawCAD2022_Utility.CUtility
        oSetting.LicenseType = NetworkLocal
        PnlServerName.Visible = True
        LblPortOrExpDate.Visible = True
        TxtPortOrExpDate.Visible = True
        LabelServerIPAddress.Text = ResManager.GetString("ServerNameIPAddress")
        LblPortOrExpDate.Text = ResManager.GetString("PortName")
        cmdReturnLicenseSA.Visible = False
        PnlBorrowLic.Visible = True
        PnlBorrowLic.Enabled = True
        TxtLicenseType.Text = ResManager.GetString("NetworkLicense")
        TxtPortOrExpDate.Text = oSetting.LockServerPort
        TxtLicenseStatus.Text = ResManager.GetString(LicenseStatus.Active.ToString())
        If cCloudLicensingFuntions.IsBorrow = True Then
            cmdGetBorrow.Text = ReturnText
            DateTimePickerBorrow.Enabled = False
            LblBorrow.Text = ResManager.GetString("BorrowedUntil")
        Else
            cmdGetBorrow.Text = BorrowText
            DateTimePickerBorrow.Enabled = True
            LblBorrow.Text = ResManager.GetString("BorrowUntil")
        End If
        If lblBorrowAllow.Visible = True Then
            DateTimePickerBorrow.Enabled = False
        End If
        txtServerName.ReadOnly = True
        TxtPortOrExpDate.ReadOnly = True
        PanelCount.Visible = True
        TxtTotalLicense.Text = FeatureCount
        If RunFromHyDraw Then
            ' Subtracting one from available before taking the difference adds one to the
            ' in-use count. With FeatureCount 10 and FeatureCountAvailable 4 this gives 10 - 3
            ' = 7, while the plain difference in the last branch gives 6. A non-numeric count
            ' makes CDbl throw, and the error reaches the message box in
            ' GetLicenseInformation.
            TxtLicenseInUse.Text = CDbl(FeatureCount) - (CDbl(FeatureCountAvailable) - 1)
        Else
            If cCloudLicensingFuntions.CheckNamedFeatureExistsInTSForLicenseInUseCount(licensing, DesiredFeatureName, DesiredFeatureVersion) Then
                TxtLicenseInUse.Text = CDbl(FeatureCount) - (CDbl(FeatureCountAvailable) - 1)
            Else
                TxtLicenseInUse.Text = CDbl(FeatureCount) - CDbl(FeatureCountAvailable)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lays out the machine-locked view in three cases. A valid acquired license gets an
    ''' enabled Transfer/Return button and a type text chosen by whether its expiry is
    ''' Permanent. An invalid license only hides that button. No license at all makes the server
    ''' box editable and fills the fields with N/A in red. SetControls and
    ''' ChangeLicenseTypeClick also use this as the empty layout when no license is held.
    ''' </summary>
    Public Sub SetMachineLockLicUI()
        PnlServerName.Visible = True
        LabelServerIPAddress.Text = ResManager.GetString("CloudLicenseServerInstanceId")  ' modification 20.04.2013
        LblPortOrExpDate.Text = ResManager.GetString("ExpirationDate")
        PnlBorrowLic.Visible = False
        PanelCount.Visible = False
        If acquiredLicense IsNot Nothing Then
            If acquiredLicense.IsValid = True Then  ''Code modified as per the defect 2816 standout
                txtServerName.DeselectAll()
                cmdReturnLicenseSA.Text = ResManager.GetString(TransferText)
                TxtLicenseStatus.Text = ResManager.GetString(LicenseStatus.Active.ToString())
                Dim InstCLSCloudLicensing5 As New cCloudLicensingFuntions(ServerID)
                ' The comparison is case-insensitive against the localized Permanent text; a
                ' Permanent expiry shows MachineLocked, and any dated expiry shows
                ' MachineLockedTermLicense.
                If InstCLSCloudLicensing5.GetSAExpiredDate(DesiredFeatureName, DesiredFeatureVersion, Nothing).ToLowerInvariant() = ResManager.GetString("Permanent").ToLowerInvariant() Then
                    TxtLicenseType.Text = ResManager.GetString("MachineLocked")
                Else
                    TxtLicenseType.Text = ResManager.GetString("MachineLockedTermLicense")
                End If
                PanelCount.Visible = False
                PnlBorrowLic.Visible = False
                cmdReturnLicenseSA.Enabled = True
                cmdReturnLicenseSA.Visible = True
            Else
                cmdReturnLicenseSA.Visible = False
            End If
        Else
            txtServerName.Cursor = Cursors.IBeam
            txtServerName.ReadOnly = False
            TxtLicenseType.Text = "N/A"
            TxtPortOrExpDate.Text = "N/A"
            TxtLicenseStatus.Text = "N/A"
            cmdReturnLicenseSA.Enabled = False
            TxtPortOrExpDate.ForeColor = Color.Red
            TxtLicenseStatus.ForeColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Lays out the cloud view like SetNetworkLicUI, except that the label reads expiration,
    ''' the picker is not re-enabled when the license is not borrowed, and a negative in-use
    ''' count is clamped to 0 at the end.
    ''' </summary>
    Private Sub SetNetworkCloudLicUI()
        Dim oSetting As New HyDrawCAD2022_Utility.CUtility
        oSetting.LicenseType = NetworkCloud
        PnlServerName.Visible = True
        LblPortOrExpDate.Visible = True
        TxtPortOrExpDate.Visible = True
        LabelServerIPAddress.Text = ResManager.GetString("CloudLicenseServerInstanceId")
        LblPortOrExpDate.Text = ResManager.GetString("ExpirationDate")
        cmdReturnLicenseSA.Visible = False
        PnlBorrowLic.Visible = True
        PnlBorrowLic.Enabled = True
        TxtLicenseType.Text = ResManager.GetString("CloudLicense")
        TxtLicenseStatus.Text = ResManager.GetString(LicenseStatus.Active.ToString())
        If cCloudLicensingFuntions.IsBorrow Then
            cmdGetBorrow.Text = ReturnText
            DateTimePickerBorrow.Enabled = False
            LblBorrow.Text = ResManager.GetString("BorrowedUntil")
        Else
            cmdGetBorrow.Text = BorrowText
            LblBorrow.Text = ResManager.GetString("BorrowUntil")
        End If
        If lblBorrowAllow.Visible = True Then
            DateTimePickerBorrow.Enabled = False
        End If
        txtServerName.ReadOnly = True
        TxtPortOrExpDate.ReadOnly = True
        PanelCount.Visible = True
        TxtTotalLicense.Text = FeatureCount
        ' As for the network view, one is subtracted from available when hosted or when this
        ' machine holds one of the seats. Total 5 and available 5 then gives 1 in use, and total
        ' 0 with available 2 gives -1, which the clamp below turns into 0.
        If RunFromHyDraw Then
            TxtLicenseInUse.Text = CDbl(FeatureCount) - (CDbl(FeatureCountAvailable) - 1)
        Else
            If cCloudLicensingFuntions.CheckNamedFeatureExistsInTSForLicenseInUseCount(licensing, DesiredFeatureName, DesiredFeatureVersion) Then
                TxtLicenseInUse.Text = CDbl(FeatureCount) - (CDbl(FeatureCountAvailable) - 1)
            Else
                TxtLicenseInUse.Text = CDbl(FeatureCount) - CDbl(FeatureCountAvailable)
            End If
        End If

        Try

            Dim so As String = TxtLicenseInUse.Text
            Dim res As Integer = 0
            ' TryParse skips the clamp for text that is not a whole number, such as NA or a
            ' fractional result.
            If Integer.TryParse(so, res) Then
                Dim ires As Integer = Convert.ToInt32(TxtLicenseInUse.Text)
                If ires < 0 Then
                    TxtLicenseInUse.Text = "0"
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Lays out the trial view from the shared TrialExpirationDate; afterwards an empty stored
    ''' license type overrides everything with N/A.
    ''' </summary>
    Private Sub SetTrialLicUI()
        PnlServerDetails.Visible = True
        PnlBorrowLic.Visible = False
        PnlServerName.Visible = False
        TxtLicenseType.Text = ResManager.GetString("Trial")
        LblPortOrExpDate.Text = ResManager.GetString("ExpirationDate")
        PanelCount.Visible = False
        cmdReturnLicenseSA.Visible = False
        TxtPortOrExpDate.Visible = True
        LblPortOrExpDate.Visible = True
        Dim oTrailDate As Date = cCloudLicensingFuntions.TrialExpirationDate
        ' An expiry at or before the current moment counts as expired, so a trial ending today
        ' is already expired once its time has passed.
        If oTrailDate.CompareTo(Date.Now) <= 0 Then
            TxtPortOrExpDate.Text = Format(oTrailDate, "dd-MMM-yyyy")
            TxtLicenseStatus.Text = ResManager.GetString(LicenseStatus.Expired.ToString())
            TxtPortOrExpDate.ForeColor = Color.Red
            TxtLicenseStatus.ForeColor = Color.Red
        Else
            TxtPortOrExpDate.Text = Format(oTrailDate, "dd-MMM-yyyy")
            TxtLicenseStatus.Text = ResManager.GetString(LicenseStatus.Active.ToString())
            TxtPortOrExpDate.ForeColor = Color.Black
            TxtLicenseStatus.ForeColor = Color.Black
        End If
        Dim oSetting As New HyDrawCAD2022_Utility.CUtility
        ' This runs after the date check, so N/A wins over both the active and the expired
        ' display.
        If oSetting.LicenseType = "" Then
            TxtLicenseType.Text = "N/A"
            TxtPortOrExpDate.Text = "N/A"
            TxtLicenseStatus.Text = "N/A"
            TxtPortOrExpDate.ForeColor = Color.Red
            TxtLicenseStatus.ForeColor = Color.Red
        End If
    End Sub
    ''' <summary>
    ''' Chooses the per-type layout and then adjusts shared buttons. The order is: hide
    ''' borrowing if the vendor string forbids it, hide counts, apply the per-type UI, relabel
    ''' the port or expiry field, turn zero counts into NA, and finally set the
    ''' OK/Change/Activate and Close texts from the status.
    ''' </summary>
    Private Sub SetControls()
        ' SetNetworkLicUI and SetNetworkCloudLicUI set PnlBorrowLic visible again, so this
        ' hide lasts only for the other layouts.
        If Not acquiredLicense Is Nothing AndAlso Not CheckBorrowAllowed(acquiredLicense.VendorString) Then
            PnlBorrowLic.Visible = False
        End If
        PanelCount.Visible = False
        If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense Then   ' modification 20.04.2013
            SetNetworkLicUI()
        ElseIf oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.StandAlone Then   ' modification 20.04.2013
            SetMachineLockLicUI()
        ElseIf oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then  ' modification 20.04.2013
            SetNetworkCloudLicUI()
        Else
            ' An empty LicenseType, as left by ResetLicensetype, shows the empty machine-lock
            ' layout; any other unmatched type shows the trial layout.
            If LicenseType = String.Empty Then
                SetMachineLockLicUI()
            Else
                SetTrialLicUI()
            End If
        End If
        ShowPortOptions()
        If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud Or oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense Then
            ' A total of 0 from the server is shown as NA and the status is forced to Active.
            If TxtTotalLicense.Text = "0" Then
                TxtTotalLicense.Text = "NA"                  ' modification 20.04.2013--code added to set "No. of license" to NA
                TxtLicenseStatus.Text = ResManager.GetString(LicenseStatus.Active.ToString())

            End If
            If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then '  Added For FNo Weg File on 06/01/2022
                ' For cloud, an empty expiry field is shown as NA.
                If TxtTotalLicense.Text = "0" Or TxtPortOrExpDate.Text = "" Then
                    TxtPortOrExpDate.Text = "NA"
                End If
            End If
        End If
        ' The status is matched against both the enum name and its localized text, because the
        ' layout methods write the localized form.
        If ((TxtLicenseStatus.Text = LicenseStatus.Active.ToString()) Or (TxtLicenseStatus.Text.Trim = ResManager.GetString(LicenseStatus.Active.ToString()))) Then

            If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense Or oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then
                SetOkButtonText(ResManager.GetString("ChangeLicense"))
                ' While a license is borrowed, Change License stays disabled until it is
                ' returned.
                If cCloudLicensingFuntions.IsBorrow = True Then
                    BtnChangeLicense.Enabled = False
                Else
                    BtnChangeLicense.Enabled = True
                End If
            Else
                If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.StandAlone Then
                    ' When hosted, a machine-locked active license turns the button into OK,
                    ' and ChangeLicenseTypeClick closes the form on that text.
                    If RunFromHyDraw Then
                        SetOkButtonText("OK")
                        BtnChangeLicense.Enabled = True
                    Else
                        SetOkButtonText(ResManager.GetString("ActivateLicense"))
                        BtnChangeLicense.Enabled = False
                    End If
                End If
            End If
            If RunFromHyDraw Then
                ButtonClose.Text = ResManager.GetString("Close")
                IsExitHyDraw = False
            End If
        Else
            ' Any status other than Active offers activation, and when hosted it turns Close
            ' into the exit button and sets IsExitHyDraw.
            SetOkButtonText(ResManager.GetString("ActivateLicense"))
            BtnChangeLicense.Enabled = True
            If RunFromHyDraw Then
                ButtonClose.Text = ResManager.GetString("ExitHyDraw")
                IsExitHyDraw = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Resizes the button only when its text changes to or from OK, so repeated calls do not
    ''' move it. At 96 DPI, OK gets 85 wide at x 373 and other texts get 120 wide at x 338. Both
    ''' end at x 458, just left of ButtonClose at 463. The new text is assigned last because the
    ''' checks read the old one.
    ''' </summary>
    Private Sub SetOkButtonText(oText As String)
        If oText.ToUpperInvariant.Equals("OK") Then
            If Not BtnChangeLicense.Text.ToUpperInvariant.Equals("OK") Then
                BtnChangeLicense.Width = ChangeDimValueAccordingToDPI(85, Me)
                BtnChangeLicense.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(373, Me), BtnChangeLicense.Location.Y)

            End If

        Else
            If BtnChangeLicense.Text.ToUpperInvariant.Equals("OK") Then
                BtnChangeLicense.Width = ChangeDimValueAccordingToDPI(120, Me)
                BtnChangeLicense.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(338, Me), BtnChangeLicense.Location.Y)

            End If
        End If
        BtnChangeLicense.Text = oText
    End Sub
    ''' <summary>
    ''' Runs after the per-type layout in SetControls, so for a network license its PortNumber
    ''' text replaces the PortName text set by SetNetworkLicUI.
    ''' </summary>
    Private Sub ShowPortOptions()
        If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.StandAlone Or oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.Trial Or oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then
            TxtPortOrExpDate.Visible = True
            LblPortOrExpDate.Visible = True
            LblPortOrExpDate.Text = ResManager.GetString("ExpirationDate")
        ElseIf oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense Then
            TxtPortOrExpDate.Visible = True
            LblPortOrExpDate.Visible = True
            LblPortOrExpDate.Text = ResManager.GetString("PortNumber")
        End If
    End Sub
    ''' <summary>
    ''' Returns the text before the first comma of the vendor string, so
    ''' "ABC,ALLOW_BORROW:FALSE" gives "ABC" and a string without commas is returned whole. A
    ''' null or empty vendor string falls back to ServerID, which may itself be empty, or to
    ''' My.Settings.LicenseInstanceID when ServerID is Nothing.
    ''' </summary>
    Public Function GetActivationIDFromVendorString(VendorString As String) As String

        If VendorString IsNot Nothing AndAlso VendorString <> "" Then
            Dim values As String() = VendorString.Split(New Char() {","c})
            Dim ActivationID As String = ""
            ActivationID = values(0)
            Return ActivationID
        Else
            If ServerID IsNot Nothing Then
                Return ServerID
            Else
                Return My.Settings.LicenseInstanceID
            End If
        End If
    End Function

    Public Sub writeLog(str As String)
        Try
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Uses late binding on an Object, so CheckIfLicenseIsBorrowed and ReturnLicnese are
    ''' resolved by name at run time. It returns False only when a network or cloud license that
    ''' is not borrowed fails to return. Borrowed licenses, other types and any exception all
    ''' give True.
    ''' </summary>
    Public Function ReleaseLicense() As Boolean
        Dim CScadLicenseManager As Object = New CLicenseCheck
        Try
            Dim Value2 As DateTime = DateTime.MinValue
            Dim Msg As String = Nothing
            If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense Or oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then
                Dim RB_BorrowStatus As Boolean = CScadLicenseManager.CheckIfLicenseIsBorrowed(oLicenseType)
                If RB_BorrowStatus = False Then
                    Dim RB_ReturnStatus As Boolean = CScadLicenseManager.ReturnLicnese(oLicenseType, True)
                    If RB_ReturnStatus = True Then
                        CScadLicenseManager = Nothing
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
        Finally
            CScadLicenseManager = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' One button does two jobs, chosen by comparing its text with BorrowText. First the stored
    ''' license type is mapped to oLicenseType, accepting the older names too, and a network
    ''' license must have a server and port. Borrow computes a day count, releases the current
    ''' license, borrows and refreshes the counts. Return checks the license in and restores the
    ''' unborrowed state.
    ''' </summary>
    Private Sub cmdGetBorrow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdGetBorrow.Click
        Dim oSetting As HyDrawCAD2022_Utility.CUtility
        Dim serverURI, Msg As String
        Try
            writeLog("cmdGetBorrow_Click")
            oSetting = New HyDrawCAD2022_Utility.CUtility()
            ' The shared ServerPort is refreshed from CUtility before either path runs.
            ServerPort = oSetting.LockServerPort
            Dim BorrowDate As Date = DateTimePickerBorrow.Value
            If oSetting.LicenseType.ToUpper() = NetworkLocal.ToUpper() Or oSetting.LicenseType.ToUpper() = NetworkLocalOld.ToUpper() Then       ' modification 20.04.2013
                oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense
                If txtServerName.Text.Trim = "" Then
                    MsgBox(ResManager.GetString("EnterServerNameIPAddress") & ResManager.GetString("AS4"), MsgBoxStyle.OkOnly, MsgBoxCaption)
                    txtServerName.Focus()
                    Exit Sub
                ElseIf TxtPortOrExpDate.Text.Trim = "" Then
                    MsgBox(ResManager.GetString("EnterPortNumber") & ResManager.GetString("AS4"), MsgBoxStyle.OkOnly, MsgBoxCaption)
                    TxtPortOrExpDate.Focus()
                    Exit Sub
                End If
            ElseIf oSetting.LicenseType.ToUpper() = StandAlone.ToUpper() Or oSetting.LicenseType.ToUpper() = StandAloneOld.ToUpper() Then '  modification 20.04.2013
                oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.StandAlone
            ElseIf oSetting.LicenseType.ToUpper() = NetworkCloud.ToUpper() Or oSetting.LicenseType.ToUpper() = NetworkCloudOld.ToUpper() Then
                oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud
            End If
            'code added on 13/7/2023
            If TxtTotalLicense.Text <> "" And TxtLicenseInUse.Text <> "" Then
                ' Zero seats in total (shown as NA) and zero in use is treated as the seat limit
                ' being reached, and nothing is borrowed.
                If Val(TxtTotalLicense.Text) = 0 And Val(TxtLicenseInUse.Text) = 0 And cmdGetBorrow.Text.ToUpper = BorrowText.ToUpper Then
                    MsgBox(ResManager.GetString("LicensedNumbersOfUsersAlreadyReached"), MsgBoxStyle.Exclamation, MsgBoxCaption)
                    Exit Sub
                End If
            End If

            Me.Cursor = Cursors.WaitCursor
            If cmdGetBorrow.Text.ToUpper = BorrowText.ToUpper Then
                ' With an empty server name the borrow path does nothing and shows no message;
                ' the network type has already been stopped earlier with a prompt.
                If txtServerName.Text <> "" Then
                    If BorrowDate >= Now.Date Then

                        writeLog("BorrowDate " & BorrowDate)
                        writeLog("Now.Date " & Now.Date)
                        ' Today counts as a borrow day, and the time of day is dropped because
                        ' Days truncates: picking three days ahead gives 3 + 1 = 4.
                        Dim BorrowIntervalInDays As Integer = (BorrowDate - Now.Date).Days + 1 '// 30 '//If modification 20.04.2013
                        writeLog("BorrowIntervalInDays " & BorrowIntervalInDays)
                        ' This check matters once MouseDown or MouseEnter has widened MaxDate
                        ' to today plus MaxBorrowDays: the last selectable day then gives
                        ' MaxBorrowDays + 1 days, which is rejected when it exceeds
                        ' MaxBorrowPeriod.
                        If BorrowIntervalInDays <= MaxBorrowPeriod Then   ' changed for cr 11199 on 25 jan 2019
                            ' Pending window messages are processed so the wait cursor is
                            ' drawn before the blocking licensing calls.
                            Application.DoEvents()
                            InstCLSCloudLicensing = New cCloudLicensingFuntions(txtServerName.Text)
                            Dim serverResMsg As String
                            Dim oLictemp As ILicense
                            Try
                                Try
                                    ' The current checkout is released first, and any error
                                    ' from that is ignored.
                                    ReleaseLicense()
                                Catch ex As Exception
                                End Try
                                ' The switch to the borrowed state is keyed on
                                ' acquiredLicense, while the count refresh further down is
                                ' keyed on Success.
                                Success = InstCLSCloudLicensing.BorrowFeature(DesiredFeatureName, DesiredFeatureVersion, BorrowIntervalInDays, serverResMsg, oLictemp)
                                If Not acquiredLicense Is Nothing Then
                                    cCloudLicensingFuntions.IsBorrow = True
                                    cmdGetBorrow.Text = ReturnText
                                    txtServerName.ReadOnly = True
                                    LblBorrow.Text = ResManager.GetString("BorrowedUntil")
                                Else
                                    ' On failure the message depends on the type; types other
                                    ' than network and cloud show the server's own response
                                    ' text.
                                    If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then
                                        MessageBox.Show(ResManager.GetString("BorrowIsNotAllowedForThisCloudLicenseServerInstanceId"), MsgBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    ElseIf oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense Then
                                        MessageBox.Show(ResManager.GetString("BorrowIsNotAllowedForThisNetworkLicenseServer"), MsgBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Else
                                        MessageBox.Show(serverResMsg, MsgBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                            ' The counts are refreshed with a new licensing instance, and
                            ' available is reduced by one before the difference is taken. A
                            ' reported 10 total and 4 available becomes 3, so 7 are shown in
                            ' use.
                            If Success = True Then
                                If (Not (DesiredFeatureName Is Nothing) And (Not DesiredFeatureVersion Is Nothing)) Then
                                    serverURI = GetURIofServer(txtServerName.Text, TxtPortOrExpDate.Text)
                                    licensing = cCloudLicensingFuntions.GetNewLicensing
                                    FeatureCount = "0"
                                    FeatureCountAvailable = "0"


                                    Dim oIgnoreWarningReborrow As Boolean = False

                                    InstCLSCloudLicensing.SendCapabilityRequestForPreview(serverURI, licensing, DesiredFeatureName, DesiredFeatureVersion, Nothing, False, False, oIgnoreWarningReborrow)  ' modification 20.04.2013
                                    FeatureCountAvailable = CDbl(FeatureCountAvailable) - 1

                                    If (Not (ResponseM Is Nothing) Or oIgnoreWarningReborrow = True) Then ' modified for CR 941 on 10 Mar 2015
                                        TxtTotalLicense.Text = FeatureCount
                                        TxtLicenseInUse.Text = CDbl(FeatureCount) - CDbl(FeatureCountAvailable)      ' modification 20.04.2013
                                    End If
                                    ' After a borrow the date cannot be changed and the
                                    ' license type cannot be switched until the license is
                                    ' returned.
                                    DateTimePickerBorrow.Enabled = False
                                    BtnChangeLicense.Enabled = False

                                    ' Borrowability is re-evaluated for cloud with the same
                                    ' rules as in GetLicenseInformation, except that when
                                    ' trusted storage is empty the expiry is shown exactly as
                                    ' returned, without reformatting.
                                    If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then   ' modification 20.04.2013
                                        If InstCLSCloudLicensing.CanNetworkLicenseBorrowed(DesiredFeatureName, DesiredFeatureVersion, acquiredLicense) Then
                                            lblBorrowAllow.Visible = False
                                            cmdGetBorrow.Enabled = True
                                            Dim ExpiredDate As String = InstCLSCloudLicensing.GetSAExpiredDate(DesiredFeatureName, DesiredFeatureVersion, Nothing)
                                            If ExpiredDate = ResManager.GetString("Permanent") Or ExpiredDate = "" Then
                                                TxtPortOrExpDate.Text = ExpiredDate
                                            Else
                                                Dim LocalExpiredDate = DateTime.ParseExact(ExpiredDate, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture)
                                                Dim FmtLocalExpiredDate = Format(LocalExpiredDate, GetLocalDateFormat)
                                                TxtPortOrExpDate.Text = FmtLocalExpiredDate.ToString
                                            End If
                                            If ExpiredDate = "" Then
                                                TxtPortOrExpDate.Text = "NA"
                                                TxtPortOrExpDate.ForeColor = Color.Red
                                            End If
                                        Else
                                            If licensing.LicenseManager.GetTrustedStorageFeatureCollection(LicenseServerInstance.Cloud, True).Count = 0 Then
                                                lblBorrowAllow.Visible = False
                                                cmdGetBorrow.Enabled = True
                                                Dim ExpiredDate As String = InstCLSCloudLicensing.GetSAExpiredDate(DesiredFeatureName, DesiredFeatureVersion, Nothing)
                                                TxtPortOrExpDate.Text = ExpiredDate
                                                If ExpiredDate = "" Then
                                                    TxtPortOrExpDate.Text = "NA"
                                                    TxtPortOrExpDate.ForeColor = Color.Red
                                                End If
                                            Else
                                                lblBorrowAllow.Text = "*" & ResManager.GetString("BorrowIsNotAllowedForThisCloudLicenseServerInstanceId")
                                                lblBorrowAllow.Visible = True
                                                DateTimePickerBorrow.Enabled = False
                                                cmdGetBorrow.Enabled = False
                                                TxtPortOrExpDate.ForeColor = Color.Black
                                            End If
                                        End If
                                    End If
                                End If

                                ' Resetting FirstTime makes the next MouseEnter on the picker
                                ' query the server range again.
                                FirstTime = True
                            End If
                        Else
                            MsgBox(ResManager.GetString("MaximumBorrowPeriod") & MaxBorrowPeriod & " " & ResManager.GetString("DaysExceeded") & ResManager.GetString("AS4"), MsgBoxStyle.Information, MsgBoxCaption)
                        End If
                    Else
                        MsgBox(ResManager.GetString("YouMustSelectAFutureDate") & ResManager.GetString("AS4"), MsgBoxStyle.Information, MsgBoxCaption)
                    End If
                End If
            Else
                ' Returning uses the shared licensing and acquiredLicense, and creates a
                ' helper from the server text only if none exists yet.
                serverURI = GetURIofServer(txtServerName.Text, TxtPortOrExpDate.Text)
                If InstCLSCloudLicensing Is Nothing Then
                    InstCLSCloudLicensing = New cCloudLicensingFuntions(txtServerName.Text)
                End If
                ReturnSuccess = InstCLSCloudLicensing.CheckIn(serverURI, licensing, DesiredFeatureName, DesiredFeatureVersion, acquiredLicense, Msg, True, True, False, True)
                If ReturnSuccess = True Then
                    ' When hosted, a checkout is made again straight after the return, and the
                    ' form goes back to the unborrowed Borrow state with IsBorrow cleared.
                    If RunFromHyDraw Then
                        InstCLSCloudLicensing.AcivateOnlineAndCheckOut(DesiredFeatureName, DesiredFeatureVersion, Msg, acquiredLicense)
                        TxtTotalLicense.DeselectAll()
                        cmdGetBorrow.Text = BorrowText
                        cmdGetBorrow.Enabled = True
                        txtServerName.ReadOnly = False
                        TxtPortOrExpDate.ReadOnly = False
                        DateTimePickerBorrow.Enabled = True
                        DateTimePickerBorrow.Value = Date.Today
                        cCloudLicensingFuntions.IsBorrow = False
                        SetOkButtonText(ResManager.GetString("ChangeLicense"))
                        LblBorrow.Text = ResManager.GetString("BorrowUntil")
                    Else
                        ' When not hosted, the counts are refreshed with available reduced by
                        ' one, a negative in-use value is clamped to 0, the status is set to
                        ' Active and the whole borrow panel is disabled.
                        FeatureCount = "0"
                        FeatureCountAvailable = "0"
                        Dim oIgnoreWarningReturn As Boolean = False ' added for CR 348
                        InstCLSCloudLicensing.SendCapabilityRequestForPreview(serverURI, licensing, DesiredFeatureName, DesiredFeatureVersion, Nothing, False, False, oIgnoreWarningReturn) ' modification 20.04.2013

                        FeatureCountAvailable = CDbl(FeatureCountAvailable) - 1
                        If (Not (ResponseM Is Nothing) Or oIgnoreWarningReturn = True) Then
                            TxtTotalLicense.Text = FeatureCount
                            TxtLicenseInUse.Text = CDbl(FeatureCount) - CDbl(FeatureCountAvailable)      ' modification 20.04.2013
                        End If

                        Dim so As String = TxtLicenseInUse.Text
                        Dim res As Integer = 0
                        If Integer.TryParse(so, res) Then
                            Dim ires As Integer = Convert.ToInt32(TxtLicenseInUse.Text)
                            If ires < 0 Then
                                TxtLicenseInUse.Text = "0"
                            End If
                        End If
                        TxtLicenseStatus.Text = ResManager.GetString(LicenseStatus.Active.ToString())
                        PnlBorrowLic.Enabled = False
                    End If
                    BtnChangeLicense.Enabled = True
                Else
                    ' A failed check-in shows the message returned in Msg, and the button
                    ' keeps its Return text.
                    MsgBox(Msg, MsgBoxStyle.OkOnly, MsgBoxCaption)
                End If
            End If
        Catch ex As Exception

        Finally
            ' The wait cursor is always restored, including after the early Exit Sub paths
            ' inside the Try.
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' An OK caption only closes the form. Otherwise the shared server and ID values are
    ''' cleared, the current server is saved in ServerIP_Old and the license options dialog
    ''' opens modally. OK reruns GetLicenseInformation, which rereads server and port but
    ''' branches on the existing oLicenseType, since ReadSettings is not run again.
    ''' </summary>
    Private Sub ChangeLicenseTypeClick() Handles BtnChangeLicense.Click
        Try
            If BtnChangeLicense.Text.ToUpperInvariant() <> "OK" Then
                StandaloneCLSID = ""
                NetworkLocalServer = ""
                NetworkLocalPort = ""
                NetworkCloudCLSID = ""
                ServerIP_Old = txtServerName.Text
                Dim LicOpt As New LicenseOptionsHyDraw(True)
                Me.Focus()
                'Show LicenseOptionsHyDraw form
                If LicOpt.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' The borrow controls are re-enabled before the refresh because
                    ' GetLicenseInformation only disables them.
                    lblBorrowAllow.Visible = False
                    DateTimePickerBorrow.Enabled = True
                    cmdGetBorrow.Enabled = True
                    GetLicenseInformation()
                    Me.Focus()
                Else    ' Code changed modification 20.04.2013 1st if condition
                    ' A cancelled dialog with no license held leaves the empty machine-lock
                    ' layout with the server panel hidden; when hosted, Close becomes the exit
                    ' button.
                    If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.StandAlone And acquiredLicense Is Nothing Then
                        SetMachineLockLicUI()
                        PnlServerName.Visible = False
                        If RunFromHyDraw Then
                            ButtonClose.Text = ResManager.GetString("ExitHyDraw")
                            IsExitHyDraw = True
                        End If
                    ElseIf (oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkCloud Or oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense) And acquiredLicense Is Nothing Then
                        SetMachineLockLicUI()
                        PnlServerName.Visible = False
                        If RunFromHyDraw Then
                            ButtonClose.Text = ResManager.GetString("ExitHyDraw")
                            IsExitHyDraw = True
                        End If
                    End If
                End If
                Me.Focus()
                LicOpt = Nothing
            Else
                Me.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub
    'Return the license with modificaion 20.04.2013
    Private Sub cmdReturnLicenseSA_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReturnLicenseSA.Click
        ' oLicenseType is forced to StandAlone before the confirmation, so it stays that way
        ' even if the user answers No. The confirmation text warns about losing work only when
        ' hosted.
        Dim returnResult As DialogResult
        oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.StandAlone
        If RunFromHyDraw Then
            returnResult = MessageBox.Show(ResManager.GetString("AllUnsavedChangesMayBeLostAndAccessToHydrawWillNotBeAvailableUntilAnotherLicenseIsActivated") & vbCrLf & vbCrLf &
                                                    ResManager.GetString("DoYouWantToReturnTheLicense"), "HyDraw CAD 2022",
                                                     MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
        Else
            returnResult = MessageBox.Show(ResManager.GetString("DoYouWantToReturnTheLicense"), "HyDraw CAD 2022 License Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
        End If
        If returnResult = Windows.Forms.DialogResult.Yes Then
            ' A failed ReturnLicense leaves the form unchanged and shows nothing.
            InstCLSCloudLicensing = New cCloudLicensingFuntions(txtServerName.Text)
            'Code changed modification 20.04.2013

            If InstCLSCloudLicensing.ReturnLicense(False) Then
                TxtPortOrExpDate.Text = "N/A"
                ' Setting the status raises TextChanged, which colors it red and, because the
                ' expiry text is N/A, leaves the expiry black.
                TxtLicenseStatus.Text = ResManager.GetString("Returned")
                SetOkButtonText(ResManager.GetString("ActivateLicense"))
                BtnChangeLicense.Enabled = True
                cmdReturnLicenseSA.Enabled = False
                If RunFromHyDraw Then
                    ButtonClose.Text = ResManager.GetString("ExitHyDraw")
                    IsExitHyDraw = True
                End If

            End If

        End If
    End Sub
    ''' <summary>
    ''' InitializeComponent must run first, because UpdateFromResourceFile localizes the
    ''' controls it creates. The host flag then picks the artwork, rights label, history button
    ''' and build box width. The feature name, version, caption and yearly interval are copied
    ''' into shared fields, and ServerID, PortNumber and LicenseType are seeded from CUtility
    ''' for ReadSettings.
    ''' </summary>
    Public Sub New(ByVal FromHyDraw As Boolean)
        InitializeComponent()
        Application.EnableVisualStyles()
        If ResManager Is Nothing Then
            ResManager = New VestLocalization.ResManager
        End If
        ResManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        Dim oSetting As New HyDrawCAD2022_Utility.CUtility
        RunFromHyDraw = FromHyDraw
        If FromHyDraw Then
            LblRights.Visible = True
            LblRights.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(14, Me), ChangeDimValueAccordingToDPI(125, Me))
            BtnLicenseAgreement.Visible = True
            PictureBox1.Image = My.Resources.About_Background
            PanelTop.BackColor = System.Drawing.Color.White
            Me.ShowInTaskbar = False
            BtnVerHistory.Visible = True
            ' At 96 DPI the build box ends at 455 + 74 = 529, before BtnVerHistory at x 536;
            ' when that button is hidden the box widens to 107 and ends at 562.
            TxtBuildNumber.Size = New Size(ChangeDimValueAccordingToDPI(74, Me), ChangeDimValueAccordingToDPI(20, Me))
        Else
            LblRights.Visible = False
            BtnLicenseAgreement.Visible = False
            PictureBox1.Image = My.Resources.LicenseManagerSplash_STA_CAD2022
            PanelTop.BackColor = System.Drawing.SystemColors.Control
            Me.ShowInTaskbar = True
            BtnVerHistory.Visible = False
            TxtBuildNumber.Size = New Size(ChangeDimValueAccordingToDPI(107, Me), ChangeDimValueAccordingToDPI(20, Me))
        End If

        DesiredFeatureName = HyDrawLicenseManagerSettings.Common.DesiredFeatureName
        DesiredFeatureVersion = HyDrawLicenseManagerSettings.Common.DesiredFeatureVersion
        MsgBoxCaption = HyDrawLicenseManagerSettings.Common.MsgBoxCaption
        BorrowIntervalSA = HyDrawLicenseManagerSettings.Common.ReActivateSAYearly


        ServerID = oSetting.ServerID
        PortNumber = oSetting.LockServerPort
        LicenseType = oSetting.LicenseType
    End Sub
    ''' <summary>
    ''' Has effect only before Load, because ReadSettings and SetControls read LicenseType
    ''' there.
    ''' </summary>
    Public Sub ResetLicensetype()
        LicenseType = String.Empty
    End Sub
    Private Sub LicenseManager_FormClosed_1(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub
    ''' <summary>
    ''' Every click on the picker asks the server again with the second flag True and then sets
    ''' MaxDate to today plus MaxBorrowDays. If the request throws, MaxDate falls back to today
    ''' plus MaxBorrowPeriod minus one. An empty server URI skips the request and leaves the
    ''' range as it was.
    ''' </summary>
    Private Sub DateTimePickerBorrow_MouseDown(sender As Object, e As MouseEventArgs) Handles DateTimePickerBorrow.MouseDown
        Dim strServerURI As String = GetURIofServer(txtServerName.Text, TxtPortOrExpDate.Text)
        If (Not (strServerURI = "")) Then
            Try
                InstCLSCloudLicensing.SendCapabilityRequestForPreview(strServerURI, licensing, DesiredFeatureName, DesiredFeatureVersion, Nothing, True, False, False)
                DateTimePickerBorrow.MaxDate = Date.Today.AddDays(MaxBorrowDays)
            Catch ex As Exception
                DateTimePickerBorrow.MaxDate = Date.Today.AddDays(MaxBorrowPeriod - 1)
            End Try
        End If
        DateTimePickerBorrow.Update()
        DateTimePickerBorrow.Refresh()
    End Sub
    ''' <summary>
    ''' Same query as MouseDown, but only while FirstTime is True, so it runs once after Load
    ''' and once after each successful borrow.
    ''' </summary>
    Private Sub DateTimePickerBorrow_MouseEnter(sender As Object, e As EventArgs) Handles DateTimePickerBorrow.MouseEnter

        If FirstTime = True Then
            Dim strServerURI As String = GetURIofServer(txtServerName.Text, TxtPortOrExpDate.Text)
            If (Not (strServerURI = "")) Then
                Try
                    InstCLSCloudLicensing.SendCapabilityRequestForPreview(strServerURI, licensing, DesiredFeatureName, DesiredFeatureVersion, Nothing, True, False, False)
                    DateTimePickerBorrow.MaxDate = Date.Today.AddDays(MaxBorrowDays)
                Catch ex As Exception
                    DateTimePickerBorrow.MaxDate = Date.Today.AddDays(MaxBorrowPeriod - 1)
                End Try
            End If
            DateTimePickerBorrow.Update()
            DateTimePickerBorrow.Refresh()
            FirstTime = False
        End If
    End Sub

    Public Function GetProductDetails() As Tuple(Of String, String, String)
        Dim tmpConfigPath As String = String.Empty
        Dim oExe As String = System.Reflection.Assembly.GetExecutingAssembly().CodeBase
        oExe = New Uri(oExe).LocalPath
        Dim exeName As String = Path.GetDirectoryName(oExe)
        oExe = exeName + "\HyDrawCAD DataInterface.dll"
        Try
            Dim Config As System.Configuration.Configuration
            Config = System.Configuration.ConfigurationManager.OpenExeConfiguration(oExe)
            tmpConfigPath = oExe + ".config"
            If Not File.Exists(tmpConfigPath) Then
                Return New Tuple(Of String, String, String)("", "", "")
            End If
            Return New Tuple(Of String, String, String)(Config.AppSettings.Settings("ProductVersion").Value, Config.AppSettings.Settings("HyDrawBuildVersion").Value, Config.AppSettings.Settings("Copyright").Value)
        Catch ex As Exception
            Return New Tuple(Of String, String, String)("", "", "")
        End Try

    End Function

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

#Region "Change Theme"

    ''' <summary>
    ''' The status color follows the text: Active is black, anything else is red. The port or
    ''' expiry field turns red with it only when it holds a date; a network port and the N/A
    ''' text stay black.
    ''' </summary>
    Private Sub TxtLicenseStatus_TextChanged(sender As Object, e As EventArgs) Handles TxtLicenseStatus.TextChanged
        If ((TxtLicenseStatus.Text = LicenseStatus.Active.ToString()) Or (TxtLicenseStatus.Text.Trim = ResManager.GetString(LicenseStatus.Active.ToString()))) Then
            TxtLicenseStatus.ForeColor = Color.Black
            TxtPortOrExpDate.ForeColor = Color.Black
        Else
            TxtLicenseStatus.ForeColor = Color.Red
            If oLicenseType = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel.NetworkLicense Then
                TxtPortOrExpDate.ForeColor = Color.Black
            Else
                If TxtPortOrExpDate.Text = "N/A" Then
                    TxtPortOrExpDate.ForeColor = Color.Black
                Else
                    TxtPortOrExpDate.ForeColor = Color.Red
                End If
            End If
        End If
    End Sub
#End Region

#Region "Open About Forms"
    'Open LicenseAgreement form on click
    Private Sub BtnLicenseAgreement_Click(sender As Object, e As EventArgs) Handles BtnLicenseAgreement.Click
        ' The resource manager is handed over before the dialog is constructed, so the dialog
        ' can localize itself.
        LicenseAgreement.SetResourceManager(ResManager)
        Dim LicAgreement As New LicenseAgreement
        LicAgreement.ShowDialog()
        LicAgreement = Nothing
    End Sub
    'Open InstalledUpdates form on click
    Private Sub BtnVerHistory_Click(sender As Object, e As EventArgs) Handles BtnVerHistory.Click
        Dim InstalledUpdate As New InstalledUpdates
        InstalledUpdate.ShowDialog()
        InstalledUpdate.Dispose()
        InstalledUpdate = Nothing
    End Sub
#End Region
#Region "Geting form instance from HyDraw"
    ''' <summary>
    ''' Scaling and screen placement run on Shown, after the form has its final handle and size.
    ''' </summary>
    Private Sub FLicenseSettings_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        HyDrawCAD2022_Utility.CUtility.SetImageScaling(Me)
        HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
#End Region
End Class
