Imports System.Windows.Forms
Imports System.Drawing
Imports VestLocalization
Imports HyDrawLicenseManagerSettings
Imports HyDrawCAD2022_Utility
Imports Autodesk.AutoCAD.Windows
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

''' <summary>
''' Dialog that picks a license model and applies it. Saved choices come in through CUtility in the
''' constructor. The radio-button handlers lay the form out for each model and reload the text boxes
''' from the cached values NetworkLocalServer, StandaloneCLSID, NetworkLocalPort and
''' NetworkCloudCLSID, while the TextChanged handlers write typed text back into them, so each model
''' keeps its own entries as the user switches. btnApply_Click validates, releases, activates, saves
''' and ends with DialogResult OK; ClsCommonLicensing.oLicenseType is read and written throughout as
''' the shared record of the current model.
''' </summary>
Public Class LicenseOptionsHyDraw


    ''' <summary>
    ''' Built anew by ActivateLicense and RbtnTrial_CheckedChanged, each time keyed on the server or
    ''' cloud text of that moment, so it always reflects the last of those calls.
    ''' </summary>
    Private InstCLSCloudLicensing As cCloudLicensingFuntions
    ''' <summary>
    ''' Localised message text filled from ResManager in Load, so it is empty until the form has
    ''' loaded.
    ''' </summary>
    Friend StrLicenseInUse As String
    Private StrErrorOccured As String
    Private StrLicActivated As String
    Private StrLicRenewed As String
    ''' <summary>
    ''' Supplies every localised string and control caption; the field initialiser runs before the
    ''' constructor body, so it is ready when the constructor first uses it.
    ''' </summary>
    Private ResManager As New ResManager
    Public ShowRenewLicenseOptions As Boolean = False


#Region "CallFromAutoCAD"
    ''' <summary>
    ''' Mostly using this method for testing from Visual Studio. As in Plugin code, we are using MFC
    ''' </summary>
    Private Sub LicenseOptionsHyDraw_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetProtocol()
        StrLicenseInUse = ResManager.GetString("LicenseCurrentlyInUse")
        StrErrorOccured = ResManager.GetString("FollowingErrorOccurredWhileActivatingTheRequest")
        StrLicActivated = ResManager.GetString("YourLicenseHasBeenActivatedSuccessfully")
        StrLicRenewed = ResManager.GetString("YourLicenseHasBeenRenewedSuccessfully")
        ' Docked so the panel follows the form size that is pinned below and again in every mode
        ' handler.
        Me.FrameLicenseType.Dock = DockStyle.Fill
        ' Design sizes are in 96-DPI units and are scaled by DpiX/96: at 144 DPI the 358-wide form
        ' becomes 537 pixels; the Double result is converted to Integer on assignment.
        Me.Width = ChangeDimValueAccordingToDPI(358, Me)
        Me.Height = ChangeDimValueAccordingToDPI(300, Me)
        ' Minimum and maximum are the same size, so the user cannot resize; each mode handler pins
        ' both again for its own height, 300 for single-user and trial and 364 for multi-user.
        Me.MinimumSize = New Size(ChangeDimValueAccordingToDPI(358, Me), ChangeDimValueAccordingToDPI(300, Me))
        Me.MaximumSize = New Size(ChangeDimValueAccordingToDPI(358, Me), ChangeDimValueAccordingToDPI(300, Me))
        FrameLicenseType.Visible = True
        ' Saving here also writes LicenseOptionLocation, which the designer binds to the form
        ' Location with OnPropertyChanged updates.
        My.Settings.Save()
        ' The selection is made again from the shared oLicenseType because the constructor may
        ' have ended in HideTrialButton, which forces Single-User checked whatever was chosen
        ' before.
        If ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.StandAlone Then
            rbtnStandAlone.Checked = True
            Dim ohydrawUtility As New CUtility
            ' Runs after the Checked change, so the saved ServerID overrides the StandaloneCLSID
            ' value the handler just loaded into the box.
            TxtServerName.Text = ohydrawUtility.ServerID
            ohydrawUtility = Nothing
        ElseIf ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkLocal Then
            rbtnNetworkLocal.Checked = True
        ElseIf ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then
            ' Multi-User is checked first so its handler makes the local and cloud sub-options
            ' visible, and the cloud option is then chosen inside it.
            rbtnNetworkLocal.Checked = True
            RbnCloudLicense.Checked = True
        Else
            ' RbtnTrial is visible only when SetTrialButton showed it. The handler is called
            ' directly because the constructor may already have checked the button, and setting
            ' Checked to its current value raises no CheckedChanged, which would leave the trial
            ' layout and expiry text unset.
            If RbtnTrial.Visible = True Then
                RbtnTrial.Checked = True
                RbtnTrial_CheckedChanged(sender, e)
            Else
                ' Called directly for the same reason, so the single-user layout is applied even
                ' when the button was already checked.
                rbtnStandAlone.Checked = True
                rbtnStandAlone_CheckedChanged(sender, e)
            End If
        End If
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Scales a 96-DPI design value to the DPI of the given form: at 120 DPI the factor is 1.25, so
    ''' 322 becomes 402.5. With Nothing the value comes back unscaled; if CreateGraphics or DpiX
    ''' throws, the empty Catch leaves NewValue at its default and 0 is returned. Every call in this
    ''' class passes Me, a Form, so VB overload resolution binds it to this Shared overload rather
    ''' than the instance one that takes a Control.
    ''' </summary>
    Private Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As System.Windows.Forms.Form) As Double
        Dim NewValue As Double
        Try
            If CurrentForm IsNot Nothing Then
                Dim atemp As System.Drawing.Graphics = CurrentForm.CreateGraphics
                Dim ScaleValue As Double = atemp.DpiX / 96
                NewValue = Value * ScaleValue
                atemp.Dispose()
            Else
                NewValue = Value
            End If
        Catch ex As Exception

        End Try
        Return NewValue
    End Function

    ''' <summary>
    ''' Close Server form and set dialog result to able to know it is closed by clicking Cancel Button
    ''' </summary>
    Private Sub BtnCloseServer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCloseServer.Click
        Me.Focus()
        ' On a modally shown form, assigning DialogResult closes it and ShowDialog returns Cancel;
        ' the designer gives the button the same DialogResult.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Irrespective of user wants to change license type or not. If user wants to change the type then release the current License
    ''' </summary>
    Friend Sub btnApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnApply.Click
        writelog("Apply license")
        Me.Focus()
        ' ServerPort is taken from the port box before the model is known, so it holds that text
        ' for every model.
        ServerPort = txtPortNumber.Text.Trim
        Dim returnLic As Boolean = False
        Dim oUtil As New CUtility
        Dim OldLicenseType As ClsCommonLicensing.ClientLicensingModel
        Dim NewLicenseType As ClsCommonLicensing.ClientLicensingModel
        ' Multi-User covers both a local license server and the cloud; RbnCloudLicense decides
        ' which.
        If rbtnNetworkLocal.Checked = True Then
            ' The previous model is captured before the shared oLicenseType is overwritten, so
            ' ReturnNetworkLicense can release the license under the model that acquired it.
            OldLicenseType = ClsCommonLicensing.oLicenseType
            If RbnCloudLicense.Checked = True Then
                NewLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkCloud
                ClsCommonLicensing.oLicenseType = NewLicenseType

                If txtNetworkCloudCLSID.Text.Trim = "" Then
                    MsgBox(ResManager.GetString("EnterCloudLicenseServerInstanceId") & ResManager.GetString("AS4"), MsgBoxStyle.OkOnly, MsgBoxCaption)
                    txtNetworkCloudCLSID.Focus()
                    Exit Sub
                End If

                ' check if license is for the same server
                If OldLicenseType = NewLicenseType Then
                    ' Same cloud instance ID as saved, with a license already held, means nothing
                    ' to change; the dialog closes without release or activation, and Close on a
                    ' modal form leaves DialogResult Cancel.
                    If txtNetworkCloudCLSID.Text.Trim = oUtil.ServerID Then
                        ' same server
                        If acquiredLicense IsNot Nothing Then
                            Me.Close()
                            Exit Sub
                        End If
                    End If
                End If
            Else
                NewLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkLocal
                ClsCommonLicensing.oLicenseType = NewLicenseType
                If TxtServerName.Text.Trim = "" Then
                    MsgBox(ResManager.GetString("EnterServerNameIPAddress") & ResManager.GetString("AS4"), MsgBoxStyle.OkOnly, MsgBoxCaption)
                    TxtServerName.Focus()
                    Exit Sub
                End If
                If txtPortNumber.Text.Trim = "" Then
                    MsgBox(ResManager.GetString("EnterPortNumber") & ResManager.GetString("AS4"), MsgBoxStyle.OkOnly, MsgBoxCaption)
                    txtPortNumber.Focus()
                    Exit Sub
                End If


                ' check if license is for the same server
                If OldLicenseType = NewLicenseType Then
                    ' maybe same server but different port, genuine request
                    If txtPortNumber.Text.Trim = oUtil.LockServerPort Then
                        ' Same model, port and server as saved, with a license held, closes
                        ' without changes. For example, with "srv1" saved on port 27000, typing
                        ' "srv1" with 27001 fails the port test and goes on to release and
                        ' reactivate.
                        If TxtServerName.Text.Trim = oUtil.ServerID Then
                            ' same server
                            If acquiredLicense IsNot Nothing Then
                                Me.Close()
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            End If
            ' Only a network or cloud previous model goes through the release prompt; a Trial or
            ' StandAlone previous model counts as nothing to return, so returnLic becomes True
            ' directly.
            If OldLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkCloud Or OldLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkLocal Then
                returnLic = ReturnNetworkLicense(OldLicenseType, NewLicenseType, oUtil)
            Else
                returnLic = True
            End If
            ' ServerIP_New takes the server box text for both the local and the cloud choice.
            ServerIP_New = TxtServerName.Text
        ElseIf rbtnStandAlone.Checked = True Then
            OldLicenseType = ClsCommonLicensing.oLicenseType
            NewLicenseType = ClsCommonLicensing.ClientLicensingModel.StandAlone
            ClsCommonLicensing.oLicenseType = NewLicenseType
            ' Single-user needs a non-empty TxtServerName, which this mode labels as the instance
            ' ID.
            If TxtServerName.Text.Trim = "" Then
                MsgBox(ResManager.GetString("EnterCloudLicenseServerInstanceId") & ResManager.GetString("AS4"), MsgBoxStyle.OkOnly, MsgBoxCaption)
                TxtServerName.Focus()
                Exit Sub
            End If
            writelog("DeleteTrustedStorageByType")
            ' This runs before ReturnNetworkLicense, so it happens even if the user then declines
            ' the release prompt.
            DeleteTrustedStorageByType()
            ' Called whatever the previous model was, so any held license, including an earlier
            ' single-user one, goes through the release prompt.
            returnLic = ReturnNetworkLicense(OldLicenseType, NewLicenseType, oUtil)
        ElseIf RbtnTrial.Checked Then
            ' Trial needs no input and releases nothing; the trial state was prepared when the
            ' Trial button was checked.
            ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.Trial
            returnLic = True
        End If
        writelog("license returned, if any")
        If returnLic Then
            Dim ErrorMsg As String = ""
            If ClsCommonLicensing.oLicenseType <> ClsCommonLicensing.ClientLicensingModel.Trial Then
                writelog("ActivateLicense if trial")
                ' ActivateLicense sets the shared Success flag that the next test reads; Trial
                ' skips activation and passes on the model alone.
                ActivateLicense(ErrorMsg)
            End If
            If Success = True Or ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.Trial Then
                Dim strLicenseType As String = ""
                ' The enum is turned back into the model strings that the constructor compares
                ' with CUtility.LicenseType, so the saved choice is recognised next time.
                If ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkLocal Then
                    strLicenseType = NetworkLocal
                ElseIf ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.StandAlone Then
                    strLicenseType = StandAlone
                ElseIf ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then
                    strLicenseType = NetworkCloud
                Else
                    strLicenseType = Trial
                End If

                ' Cloud saves the instance ID as ServerID with an empty port; the other models
                ' save the server box and the port box, even single-user, whose port box is
                ' hidden.
                If ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then
                    oUtil.ServerID = txtNetworkCloudCLSID.Text.Trim
                    oUtil.LockServerPort = ""
                Else
                    oUtil.ServerID = TxtServerName.Text.Trim
                    oUtil.LockServerPort = txtPortNumber.Text.Trim
                End If
                oUtil.LicenseType = strLicenseType

                cCloudLicensingFuntions.IsBorrow = False
                Me.Focus()
                ' OK closes the modal dialog and tells the caller that a new license model is in
                ' place.
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If

        End If
        OldLicenseType = Nothing
        NewLicenseType = Nothing
        oUtil = Nothing
        Me.Focus()
    End Sub

    Private Sub PreviewAndSaveDetails(ByVal ErrorMsg As String)
        writelog("PreviewAndSaveDetails")
        If DesiredFeatureName IsNot Nothing And DesiredFeatureVersion IsNot Nothing Then
            Dim LicenseType As String = ""
            FeatureCount = "0"
            FeatureCountAvailable = "0"
            Dim uri As String = GetURIofServer(TxtServerName.Text, ServerPort)
            licensing = cCloudLicensingFuntions.GetNewLicensing
            Try
                InstCLSCloudLicensing.SendCapabilityRequestForPreview(uri, licensing, DesiredFeatureName, DesiredFeatureVersion, Nothing, False, False, False)
            Catch ex As Exception
                ErrorMsg = cCloudLicensingFuntions.HandleException(ex, DesiredFeatureName, False)
                Exit Sub
            End Try
            FeatureCountAvailable -= 1
            TxtServerName.ReadOnly = True
            If ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkLocal Then
                LicenseType = NetworkLocal
            ElseIf ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.StandAlone Then
                LicenseType = StandAlone
            End If
            Dim oUtil As New CUtility
            oUtil.ServerID = TxtServerName.Text
            oUtil.LockServerPort = txtPortNumber.Text
            oUtil.LicenseType = LicenseType
            oUtil.ExpiryDate = FinalExpirationSA
            oUtil.TotalLicense = FeatureCount
            oUtil.TotalLicenseInUse = FeatureCount - FeatureCountAvailable
            My.Settings.Save()


        End If
        writelog("PreviewAndSaveDetails success")
    End Sub

    ''' <summary>
    ''' Releases the license currently held before a switch. With no acquiredLicense it returns True
    ''' without asking; otherwise the user must confirm, and No returns False so btnApply_Click
    ''' skips activation. The release uses the ServerID and LockServerPort saved in oUtil, not the
    ''' text boxes, so it targets the server the held license came from.
    ''' </summary>
    Private Function ReturnNetworkLicense(ByVal OldLicenseType As ClsCommonLicensing.ClientLicensingModel, ByVal NewLicenseType As ClsCommonLicensing.ClientLicensingModel, ByVal oUtil As CUtility) As Boolean
        If Not acquiredLicense Is Nothing Then
            Dim ans As Windows.Forms.DialogResult
            ans = MessageBox.Show(ResManager.GetString("YourExistingLicenseWillBeReleased") & vbCrLf & ResManager.GetString("DoYouWantToContinue"), "HyDraw CAD", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            If ans = Windows.Forms.DialogResult.Yes Then
                ' The shared model is set back to the old one for the release call and then to the
                ' new one, so the release runs under the model that acquired the license.
                ClsCommonLicensing.oLicenseType = OldLicenseType
                Dim ClsCloud As New cCloudLicensingFuntions(oUtil.ServerID)
                ClsCloud.ReturnLicenseWhileSwitching(oUtil.ServerID, oUtil.LockServerPort)
                ClsCloud = Nothing
                ClsCommonLicensing.oLicenseType = NewLicenseType
                Return True
            End If
        Else
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Activates and checks out DesiredFeatureName at DesiredFeatureVersion from the cloud instance
    ''' ID or the server box, chosen by model, and stores the result in Success. The license counts
    ''' as acquired only if acquiredLicense is set and no error text came back; otherwise ErrorMsg
    ''' is shown. The Finally restores the Apply button and the cursor even when the call throws, in
    ''' which case the exception is only logged.
    ''' </summary>
    Private Sub ActivateLicense(ByRef ErrorMsg As String)
        If ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then
            InstCLSCloudLicensing = New cCloudLicensingFuntions(txtNetworkCloudCLSID.Text.Trim)
        Else
            InstCLSCloudLicensing = New cCloudLicensingFuntions(TxtServerName.Text.Trim)
        End If
        writelog("ActivateLicense")
        Try
            Me.Cursor = Cursors.WaitCursor
            btnApply.Enabled = False
            writelog("AcivateOnlineAndCheckOut")
            Success = InstCLSCloudLicensing.AcivateOnlineAndCheckOut(DesiredFeatureName, DesiredFeatureVersion, ErrorMsg, Nothing)
            writelog("License found")
            ' ErrorMsg arrives as "" from btnApply_Click; in VB a Nothing string also compares
            ' equal to "".
            If acquiredLicense IsNot Nothing And ErrorMsg = "" Then
                ' Only the network and cloud models switch oTimerOptions to LicenseLess;
                ' single-user keeps its current timer option.
                If Not (ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.StandAlone) Then
                    ClsCommonLicensing.oTimerOptions = ClsCommonLicensing.TimerOptions.LicenseLess
                End If
                ' OtherLicenseActivated is persisted here, and from then on SetTrialButton hides
                ' the trial button.
                My.Settings.OtherLicenseActivated = True
                My.Settings.Save()
                DeleteTrialTrustedStorage()
            Else
                MessageBox.Show(ErrorMsg, MsgBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            writelog(ex.ToString)
        Finally
            btnApply.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub
#End Region

#Region "Sub-Routine"

    ''' <summary>
    ''' CallFromSettings True opens the form as a license-type changer: the shared oLicenseType is
    ''' set from the saved CUtility.LicenseType string, unknown strings fall back to Trial, and the
    ''' trial button is hidden. False opens it for activation: only a saved network or cloud choice
    ''' is preselected, with focus in its box, and the trial button shows unless another license was
    ''' activated before. Apply starts disabled, and the handlers enable it once the inputs are
    ''' filled.
    ''' </summary>
    Public Sub New(ByVal CallFromSettings As Boolean)
        ' This call is required by the designer.
        InitializeComponent()
        If ResManager Is Nothing Then ResManager = New ResManager
        ResManager.UpdateFromResourceFile(Me.Controls, Me.Text)

        ' Feature name, version, caption and borrow interval are copied into shared values before
        ' any handler or activation reads them.
        DesiredFeatureName = HyDrawLicenseManagerSettings.Common.DesiredFeatureName
        DesiredFeatureVersion = HyDrawLicenseManagerSettings.Common.DesiredFeatureVersion
        MsgBoxCaption = HyDrawLicenseManagerSettings.Common.MsgBoxCaption
        BorrowIntervalSA = HyDrawLicenseManagerSettings.Common.ReActivateSAYearly

        ' Add any initialization after the InitializeComponent() call.
        btnApply.Enabled = False
        Dim ohydrawUtility As New CUtility
        Dim LicenseType As String = ohydrawUtility.LicenseType
        If CallFromSettings Then
            If LicenseType = NetworkLocal Then

                ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkLocal
                ' Checking a radio button here already runs its CheckedChanged handler, which
                ' reloads the boxes from the cached values; the assignments after it then put in
                ' the saved CUtility values.
                rbtnNetworkLocal.Checked = True
                RbnCloudLicense.Checked = False
                RbnLicNetworkLocal.Checked = True
                TxtServerName.Text = ohydrawUtility.ServerID
                txtPortNumber.Text = ohydrawUtility.LockServerPort
            ElseIf LicenseType = StandAlone Then
                ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.StandAlone
                rbtnStandAlone.Checked = True
                TxtServerName.Text = ohydrawUtility.ServerID
            ElseIf LicenseType = NetworkCloud Then
                ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkCloud
                rbtnNetworkLocal.Checked = False
                RbnCloudLicense.Checked = True
                txtNetworkCloudCLSID.Text = ohydrawUtility.ServerID
            Else
                ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.Trial
                If My.Settings.OtherLicenseActivated = False Then
                    RbtnTrial.Checked = True
                End If
            End If
            Me.Text = ResManager.GetString("ChangeLicenseType")
            ' Hiding the trial button also checks Single-User, which replaces the selection made
            ' above; Load selects again from oLicenseType.
            SetTrialButton(False)
        Else
            Me.Text = ResManager.GetString("HyDrawCAD2022ActivateLicense")
            If LicenseType = NetworkLocal Then
                rbtnNetworkLocal.Checked = True
                RbnCloudLicense.Checked = False
                RbnLicNetworkLocal.Checked = True
                TxtServerName.Text = ohydrawUtility.ServerID
                TxtServerName.Focus()
                TxtServerName.Select(TxtServerName.Text.Length, 0)
                txtPortNumber.Text = ohydrawUtility.LockServerPort
            ElseIf LicenseType = NetworkCloud Then
                rbtnNetworkLocal.Checked = False
                RbnCloudLicense.Checked = True
                txtNetworkCloudCLSID.Text = ohydrawUtility.ServerID
                txtNetworkCloudCLSID.Focus()
                txtNetworkCloudCLSID.Select(txtNetworkCloudCLSID.Text.Length, 0)
            End If
            SetTrialButton(True)
        End If
        ' Run again now that Me.Text holds the mode-specific title and the handlers have written
        ' their captions.
        ResManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub


    ''' <summary>
    ''' Three-button layout, with Single-User and Multi-User at their design positions of 130 and
    ''' 225 and the highlight bars kept under them at y 68.
    ''' </summary>
    Private Sub ShowTrialButton()
        RbtnTrial.Visible = True
        LblTrial.Visible = True
        rbtnStandAlone.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(130, Me), ChangeDimValueAccordingToDPI(11, Me))
        LblSingleUser.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(130, Me), ChangeDimValueAccordingToDPI(68, Me))
        rbtnNetworkLocal.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(225, Me), ChangeDimValueAccordingToDPI(11, Me))
        LblMultiUser.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(225, Me), ChangeDimValueAccordingToDPI(68, Me))

    End Sub

    ''' <summary>
    ''' Two-button layout centred at 62 and 199. Single-User is checked because the hidden Trial
    ''' button must not stay selected, which raises rbtnStandAlone_CheckedChanged when it was not
    ''' already checked.
    ''' </summary>
    Private Sub HideTrialButton()
        RbtnTrial.Visible = False
        LblTrial.Visible = False
        rbtnStandAlone.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(62, Me), ChangeDimValueAccordingToDPI(11, Me))
        LblSingleUser.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(62, Me), ChangeDimValueAccordingToDPI(68, Me))
        rbtnStandAlone.Checked = True
        rbtnNetworkLocal.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(199, Me), ChangeDimValueAccordingToDPI(11, Me))
        LblMultiUser.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(199, Me), ChangeDimValueAccordingToDPI(68, Me))

    End Sub

    ''' <summary>
    ''' Same DPI scaling as the Shared overload, but using the given control's DPI: it returns 0 on
    ''' an exception and the unscaled value for Nothing. Calls inside this class that pass Me bind
    ''' to the Form overload instead.
    ''' </summary>
    Public Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As System.Windows.Forms.Control) As Double
        Dim NewValue As Double
        Try
            If oControl IsNot Nothing Then
                Dim atemp As System.Drawing.Graphics = oControl.CreateGraphics
                Dim ScaleValue As Double = atemp.DpiX / 96
                NewValue = Value * ScaleValue
                atemp.Dispose()
            Else
                NewValue = Value
            End If
        Catch ex As Exception

        End Try
        Return NewValue
    End Function

    ''' <summary>
    ''' ShowTrial True still hides the button once OtherLicenseActivated is set. Any exception while
    ''' moving the buttons is swallowed, leaving the layout as it stood at that point.
    ''' </summary>
    Private Sub SetTrialButton(ByVal ShowTrial As Boolean)
        Try
            If ShowTrial Then
                If My.Settings.OtherLicenseActivated Then
                    HideTrialButton()
                Else
                    ShowTrialButton()
                End If
            Else
                HideTrialButton()
            End If
        Catch ex As Exception

        End Try
    End Sub


#End Region

#Region "Dialog Event"
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Function GetBinFilePath(Optional ByVal IsRenewRequest As Boolean = False) As String
        If IsRenewRequest = True Then
            SaveFileDialog1.Title = ResManager.GetString("SaveRenewRequest")
            SaveFileDialog1.Filter = "Binary Documents (*.bin)|*.bin"
            SaveFileDialog1.FileName = "RenewRequest.bin"
        Else
            SaveFileDialog1.Title = ResManager.GetString("SaveActivationRequest")
            SaveFileDialog1.Filter = "Binary Documents (*.bin)|*.bin"
            SaveFileDialog1.FileName = "ActivationRequest.bin"
        End If
        If SaveFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Return SaveFileDialog1.FileName
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' With ActivateOnline set, asks the FNOWebService for the number of activations still free for
    ''' ActivationID; otherwise it returns 0 without any call. A count of 0 replaces ErrorMsg with
    ''' the no-free-license text, overwriting any message the service put there.
    ''' </summary>
    Public Function GetActiableFeatureCount(ByVal ActivationID As String, ByVal ActivateOnline As Boolean, Optional ByRef ErrorMsg As String = Nothing) As Integer
        If ActivateOnline Then
            Dim FNOWebService As New FNOWebServiceClient.FNOWebService
            Dim Count As Integer = FNOWebService.GetAvailableActivationCount(ActivationID, ErrorMsg, False)

            If Count = 0 Then ErrorMsg = ResManager.GetString("ThereIsNoFreeLicenseAvailableContactYourNetworkAdministrator")
            FNOWebService = Nothing
            Return Count
        End If
        Return 0
    End Function
#End Region




    ''' <summary>
    ''' CheckedChanged also fires when the button loses its check, so the body runs only on
    ''' selection. It turns the shared server box into the single-user instance ID field, hides the
    ''' port and all multi-user options, and shrinks the form to 300 tall with the buttons at y 227.
    ''' </summary>
    Private Sub rbtnStandAlone_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnStandAlone.CheckedChanged
        If rbtnStandAlone.Checked = True Then
            lblServerid.Text = ResManager.GetString("CloudLicenseServerInstanceId")
            LblSingleUser.Visible = True
            LblTrial.Visible = False
            LblMultiUser.Visible = False
            rbtnStandAlone.Image = My.Resources.SingleUserSelected
            rbtnNetworkLocal.Image = My.Resources.Multiuser
            RbtnTrial.Image = My.Resources.Trial
            txtPortNumber.Visible = False
            LblPortNumber.Visible = False
            lblServerid.Visible = True
            TxtServerName.Visible = True
            TxtServerName.Width = ChangeDimValueAccordingToDPI(322, Me)
            LblDescription.ForeColor = Color.FromArgb(0, 102, 204)
            LblDescription.MaximumSize = New System.Drawing.Size(ChangeDimValueAccordingToDPI(322, Me), 0)
            LblDescription.AutoSize = True
            LblDescription.Text = ResManager.GetString("ActivateAMachineLockedSingleUserLicenseOnThisSystem")

            ' Decided on the box text before the reload at the end; if the reload changes the
            ' text, TxtServerName_TextChanged decides again.
            If TxtServerName.Text <> "" Then
                btnApply.Enabled = True
            Else
                btnApply.Enabled = False
            End If
            btnApply.Text = ResManager.GetString("Activate")
            RbnLicNetworkLocal.Checked = False
            TxtServerName.Enabled = True
            txtPortNumber.Enabled = True
            RbnCloudLicense.Checked = False
            txtNetworkCloudCLSID.Enabled = False
            Me.Height = ChangeDimValueAccordingToDPI(300, Me)
            Me.MinimumSize = New Size(ChangeDimValueAccordingToDPI(358, Me), ChangeDimValueAccordingToDPI(300, Me))
            Me.MaximumSize = New Size(ChangeDimValueAccordingToDPI(358, Me), ChangeDimValueAccordingToDPI(300, Me))
            FrameLicenseType.Size = New System.Drawing.Size(ChangeDimValueAccordingToDPI(338, Me), ChangeDimValueAccordingToDPI(258, Me))
            LblDescription.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(8, Me), ChangeDimValueAccordingToDPI(132, Me))
            lblServerid.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(8, Me), ChangeDimValueAccordingToDPI(163, Me))
            TxtServerName.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(10, Me), ChangeDimValueAccordingToDPI(181, Me))
            TxtServerName.Width = ChangeDimValueAccordingToDPI(322, Me)
            btnApply.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(178, Me), ChangeDimValueAccordingToDPI(227, Me))
            BtnCloseServer.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(258, Me), ChangeDimValueAccordingToDPI(227, Me))
            RbnLicNetworkLocal.Visible = False
            RbnCloudLicense.Visible = False
            LblCloudDescription.Visible = False
            lblNetworkCloudCLSID.Visible = False
            txtNetworkCloudCLSID.Visible = False
            TxtServerName.Enabled = True
            ' The three boxes are refilled from the cached values, so TxtServerName shows
            ' StandaloneCLSID here but NetworkLocalServer in multi-user mode, keeping the one
            ' box's text separate per model.
            txtNetworkCloudCLSID.Text = NetworkCloudCLSID
            TxtServerName.Text = StandaloneCLSID
            txtPortNumber.Text = NetworkLocalPort
        End If
    End Sub

    ''' <summary>
    ''' Multi-User layout: the port is visible, the server box narrows to 216 beside it, and the
    ''' form grows to 364 with the local and cloud sub-options shown. The sub-option follows the
    ''' shared oLicenseType, so cloud is preselected only when the current model is NetworkCloud.
    ''' Exceptions in the body are swallowed.
    ''' </summary>
    Private Sub rbtnNetworkLocal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnNetworkLocal.CheckedChanged
        Try
            If rbtnNetworkLocal.Checked = True Then
                txtPortNumber.Visible = True
                LblPortNumber.Visible = True
                lblServerid.Text = ResManager.GetString("ServerNameIPAddress")
                LblSingleUser.Visible = False
                LblTrial.Visible = False
                LblMultiUser.Visible = True
                rbtnStandAlone.Image = My.Resources.Singleuser
                rbtnNetworkLocal.Image = My.Resources.MultiUserSelected
                RbtnTrial.Image = My.Resources.Trial
                txtPortNumber.Visible = True
                LblPortNumber.Visible = True
                lblServerid.Visible = True
                TxtServerName.Visible = True
                TxtServerName.Width = ChangeDimValueAccordingToDPI(216, Me)
                TxtServerName.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(28, Me), ChangeDimValueAccordingToDPI(181, Me))
                lblServerid.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(26, Me), ChangeDimValueAccordingToDPI(163, Me))
                LblDescription.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(25, Me), ChangeDimValueAccordingToDPI(147, Me))
                LblDescription.ForeColor = Color.FromArgb(0, 102, 204)
                LblDescription.Text = ResManager.GetString("UseANetworkLicenseFromTheLicenseServer")
                ' As with single-user, the reload at the end may change the texts and so re-run
                ' the TextChanged checks.
                If TxtServerName.Text <> "" And txtPortNumber.Text <> "" Then
                    btnApply.Enabled = True
                Else
                    btnApply.Enabled = False
                End If
                btnApply.Text = ResManager.GetString("Apply")
                Me.Height = ChangeDimValueAccordingToDPI(364, Me)
                Me.MinimumSize = New Size(ChangeDimValueAccordingToDPI(358, Me), ChangeDimValueAccordingToDPI(364, Me))
                Me.MaximumSize = New Size(ChangeDimValueAccordingToDPI(358, Me), ChangeDimValueAccordingToDPI(364, Me))
                FrameLicenseType.Size = New System.Drawing.Size(ChangeDimValueAccordingToDPI(338, Me), ChangeDimValueAccordingToDPI(320, Me))
                lblNetworkCloudCLSID.Text = ResManager.GetString("CloudLicenseServerInstanceId")
                LblCloudDescription.Text = ResManager.GetString("UseALicenseFromTheFlexNetCloudLicenseServer")
                LblCloudDescription.ForeColor = Color.FromArgb(0, 102, 204)
                btnApply.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(178, Me), ChangeDimValueAccordingToDPI(291, Me))
                BtnCloseServer.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(258, Me), ChangeDimValueAccordingToDPI(291, Me))
                RbnLicNetworkLocal.Visible = True
                RbnCloudLicense.Visible = True
                LblCloudDescription.Visible = True
                lblNetworkCloudCLSID.Visible = True
                txtNetworkCloudCLSID.Visible = True
                ' RbnLicNetworkLocal and RbnCloudLicense both sit in FrameLicenseType, so as
                ' auto-exclusive radio buttons, checking one clears the other.
                If ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkCloud Then
                    RbnLicNetworkLocal.Checked = False
                    TxtServerName.Enabled = False
                    txtPortNumber.Enabled = False
                    RbnCloudLicense.Checked = True
                    txtNetworkCloudCLSID.Enabled = True
                Else
                    RbnLicNetworkLocal.Checked = True
                    TxtServerName.Enabled = True
                    txtPortNumber.Enabled = True
                    RbnCloudLicense.Checked = False
                    txtNetworkCloudCLSID.Enabled = False
                End If
                txtNetworkCloudCLSID.Text = NetworkCloudCLSID
                TxtServerName.Text = NetworkLocalServer
                txtPortNumber.Text = NetworkLocalPort
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Selecting Trial sets the shared model to Trial at once, hides all server inputs and asks
    ''' AddTrialLicense for the expiry date. A date not after now counts as expired and disables
    ''' Apply, and the default Date value means no date came back, which gives the generic expired
    ''' text. A later date is shown as dd-MMM-yyyy and enables Apply, now captioned Start.
    ''' </summary>
    Private Sub RbtnTrial_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnTrial.CheckedChanged
        If RbtnTrial.Checked = True Then
            ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.Trial
            LblSingleUser.Visible = False
            LblTrial.Visible = True
            LblMultiUser.Visible = False
            rbtnStandAlone.Image = My.Resources.Singleuser
            rbtnNetworkLocal.Image = My.Resources.Multiuser
            RbtnTrial.Image = My.Resources.TrialSelected
            TxtServerName.Visible = False
            txtPortNumber.Visible = False
            lblServerid.Visible = False
            LblPortNumber.Visible = False
            ' The instance is keyed on the server box text even though trial mode hides that box.
            InstCLSCloudLicensing = New cCloudLicensingFuntions(TxtServerName.Text)
            Dim TrialExpireDate As Date = InstCLSCloudLicensing.AddTrialLicense()
            ' CompareTo is positive only when the expiry lies after the current time, so an expiry
            ' equal to now counts as expired.
            If Not TrialExpireDate.CompareTo(Date.Now) > 0 Then
                If TrialExpireDate <> #1/1/0001 12:00:00 AM# Then
                    LblDescription.Text = ResManager.GetString("YoutrialLicenseExpiredOn") & Format(TrialExpireDate, "dd-MMM-yyyy") + "."
                Else
                    LblDescription.Text = ResManager.GetString("YourTrialLicenseIsExpired")
                End If
                LblDescription.ForeColor = Color.Red
                btnApply.Enabled = False
            Else
                LblDescription.Text = ResManager.GetString("YourTrialLicenseWillExpireOn") & Format(TrialExpireDate, "dd-MMM-yyyy") + "." & vbCrLf & ResManager.GetString("ClickStartToContinueWithTrialLicense")
                LblDescription.ForeColor = Color.FromArgb(0, 102, 204)
                btnApply.Enabled = True
            End If
            btnApply.Text = ResManager.GetString("Start")
            btnApply.Select()
            RbnLicNetworkLocal.Checked = False
            RbnCloudLicense.Checked = False
            Me.Height = ChangeDimValueAccordingToDPI(300, Me)
            Me.MinimumSize = New Size(ChangeDimValueAccordingToDPI(358, Me), ChangeDimValueAccordingToDPI(300, Me))
            Me.MaximumSize = New Size(ChangeDimValueAccordingToDPI(358, Me), ChangeDimValueAccordingToDPI(300, Me))
            LblDescription.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(8, Me), ChangeDimValueAccordingToDPI(132, Me))
            btnApply.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(178, Me), ChangeDimValueAccordingToDPI(227, Me))
            BtnCloseServer.Location = New System.Drawing.Point(ChangeDimValueAccordingToDPI(258, Me), ChangeDimValueAccordingToDPI(227, Me))
            RbnLicNetworkLocal.Visible = False
            RbnCloudLicense.Visible = False
            LblCloudDescription.Visible = False
            lblNetworkCloudCLSID.Visible = False
            txtNetworkCloudCLSID.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' In multi-user mode both the server and the port box must be non-blank; in single-user mode
    ''' only the server box must be. Trimmed text decides Apply, but the raw text is cached into
    ''' NetworkLocalServer or StandaloneCLSID, so a box of spaces disables Apply yet is kept. With
    ''' Trial checked, nothing happens.
    ''' </summary>
    Private Sub TxtServerName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtServerName.TextChanged
        If rbtnNetworkLocal.Checked = True Then
            If TxtServerName.Text.Trim <> "" And txtPortNumber.Text.Trim() <> "" Then
                btnApply.Enabled = True
            Else
                btnApply.Enabled = False
            End If
            NetworkLocalServer = TxtServerName.Text
        ElseIf rbtnStandAlone.Checked = True Then
            If TxtServerName.Text.Trim <> "" Then
                btnApply.Enabled = True
            Else
                btnApply.Enabled = False
            End If
            StandaloneCLSID = TxtServerName.Text
        End If
    End Sub

    Private Sub LicenseOptionsHyDraw_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Runs at Shown, after Load has set the final size for the chosen mode.
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Decides Apply only while Multi-User with a network server is chosen, where the port is
    ''' needed; every change is cached in NetworkLocalPort.
    ''' </summary>
    Private Sub txtPortNumber_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPortNumber.TextChanged
        If rbtnNetworkLocal.Checked And RbnLicNetworkLocal.Checked Then
            btnApply.Enabled = TxtServerName.Text.Trim <> "" And txtPortNumber.Text.Trim() <> ""
        End If
        NetworkLocalPort = txtPortNumber.Text
    End Sub

    ''' <summary>
    ''' Raised on both check and uncheck, and a switch between the two sub-options raises both it
    ''' and RbnCloudLicense_CheckedChanged. Assignments that repeat a button's current Checked value
    ''' raise no further event. It acts only under Multi-User and ends by reloading the three boxes
    ''' from the cached values.
    ''' </summary>
    Private Sub RbnLicNetworkLocal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbnLicNetworkLocal.CheckedChanged
        If rbtnNetworkLocal.Checked = True Then
            If RbnLicNetworkLocal.Checked = False Then
                RbnLicNetworkLocal.Checked = False
                TxtServerName.Enabled = False
                txtPortNumber.Enabled = False
                RbnCloudLicense.Checked = True
                txtNetworkCloudCLSID.Enabled = True
            Else
                RbnLicNetworkLocal.Checked = True
                TxtServerName.Enabled = True
                txtPortNumber.Enabled = True
                RbnCloudLicense.Checked = False
                txtNetworkCloudCLSID.Enabled = False
                If TxtServerName.Text <> "" And txtPortNumber.Text <> "" Then
                    btnApply.Enabled = True
                Else
                    btnApply.Enabled = False
                End If
            End If
            txtNetworkCloudCLSID.Text = NetworkCloudCLSID
            TxtServerName.Text = NetworkLocalServer
            txtPortNumber.Text = NetworkLocalPort
        End If
    End Sub

    ''' <summary>
    ''' Mirrors RbnLicNetworkLocal_CheckedChanged but branches on RbnLicNetworkLocal rather than on
    ''' its own state; only the cloud branch decides Apply, from whether the instance ID box has
    ''' text.
    ''' </summary>
    Private Sub RbnCloudLicense_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbnCloudLicense.CheckedChanged
        If rbtnNetworkLocal.Checked = True Then
            If RbnLicNetworkLocal.Checked = False Then
                RbnLicNetworkLocal.Checked = False
                TxtServerName.Enabled = False
                txtPortNumber.Enabled = False
                RbnCloudLicense.Checked = True
                txtNetworkCloudCLSID.Enabled = True
                If txtNetworkCloudCLSID.Text <> "" Then
                    btnApply.Enabled = True
                Else
                    btnApply.Enabled = False
                End If
            Else
                RbnLicNetworkLocal.Checked = True
                TxtServerName.Enabled = True
                txtPortNumber.Enabled = True
                RbnCloudLicense.Checked = False
                txtNetworkCloudCLSID.Enabled = False
            End If
            txtNetworkCloudCLSID.Text = NetworkCloudCLSID
            TxtServerName.Text = NetworkLocalServer
            txtPortNumber.Text = NetworkLocalPort
        End If
    End Sub

    ''' <summary>
    ''' Apply follows the instance ID only while Multi-User with cloud is chosen; the text is cached
    ''' into NetworkCloudCLSID in every mode, including when the box is hidden.
    ''' </summary>
    Private Sub txtNetworkCloudCLSID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNetworkCloudCLSID.TextChanged
        If rbtnNetworkLocal.Checked = True Then
            If RbnCloudLicense.Checked = True Then
                If txtNetworkCloudCLSID.Text.Trim <> "" Then
                    btnApply.Enabled = True
                Else
                    btnApply.Enabled = False
                End If
            End If
        End If
        NetworkCloudCLSID = txtNetworkCloudCLSID.Text
    End Sub
End Class
