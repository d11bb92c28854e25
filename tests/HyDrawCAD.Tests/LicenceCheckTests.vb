' Exercises the licence checks against a server that grants nothing: the start-up checkout calls,
' the per-command gate, the options form's validation and apply, the licence manager's fields and
' buttons, the mapping of stored type text to a model, and the installed-updates list read from
' the registry. Each test writes the three stored licence settings through UseLicence, and Dispose
' writes back the values captured in sSaved when the instance was built. xUnit builds a new
' instance for each test, so the constructor clears the shared licensing objects and no acquired
' licence carries over. Dialogs runs a test's UI work while a timer closes every modal window, so
' refusals are recorded as captions and messages instead of blocking the run.
Imports System.IO
Imports System.Reflection
Imports HyDrawCAD2022_LicenseCheck
Imports HyDrawCAD2022_Utility
Imports HyDrawLicenseManagerSettings
Imports Microsoft.Win32
Imports VestLocalization
Imports Xunit
Imports Model = HyDrawLicenseManagerSettings.ClsCommonLicensing.ClientLicensingModel

''' <summary>
''' Part 005's licence jobs with the licence-server stand-in, which refuses every licence: the
''' start-up checkout, the per-command gate, the options dialog and the licence manager. Each test
''' sets the stored licence settings it needs and puts the earlier ones back.
''' </summary>
Public Class LicenceCheckTests
    Implements IDisposable

    Private ReadOnly oUtil As New CUtility
    ''' <summary>
    ''' Captured before any test changes the settings; this relies on oUtil being declared above,
    ''' since field initializers run in declaration order. The order of type, server and port
    ''' matches UseLicence's parameters, so Dispose passes the array back as it is.
    ''' </summary>
    Private ReadOnly sSaved() As String = {oUtil.LicenseType, oUtil.ServerID, oUtil.LockServerPort}
    Private ReadOnly oRes As New ResManager

    Public Sub New()
        ' Clearing the library's shared state starts each test with no licensing session and no
        ' acquired licence, which the apply test later checks is still Nothing.
        HyDrawCAD2022_LicenseCheck.Common.licensing = Nothing
        HyDrawCAD2022_LicenseCheck.Common.acquiredLicense = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        UseLicence(sSaved(0), sSaved(1), sSaved(2))
    End Sub

    Private Sub UseLicence(ByVal sType As String, ByVal sServer As String, ByVal sPort As String)
        oUtil.LicenseType = sType
        oUtil.ServerID = sServer
        oUtil.LockServerPort = sPort
    End Sub

    ''' <summary>
    ''' Runs work while a timer closes each modal window it opens; gives "caption|message" of each
    ''' (a message box's text, or the form's class name).
    ''' </summary>
    Friend Shared Function Dialogs(ByVal work As Action) As List(Of String)
        Dim oShown As New List(Of String)
        ' A Tick handler is a Windows Forms timer event, raised through the UI thread's message
        ' loop, so it fires only while work pumps messages, as a modal dialog or message box does.
        Using oTimer As New Timer With {.Interval = 100}
            AddHandler oTimer.Tick,
                Sub()
                    ' ToList copies the modal forms first, because Close removes a form from
                    ' OpenForms, which would otherwise change the collection during enumeration.
                    For Each oForm As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                        Dim oText As FieldInfo = oForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        oShown.Add(oForm.Text & "|" & If(oText Is Nothing, oForm.GetType().Name, CStr(oText.GetValue(oForm))))
                        oForm.Close()
                    Next
                End Sub
            oTimer.Start()
            work()
        End Using
        ' Returned only after work has finished and the timer is disposed, so no later tick can
        ' add to the list.
        Return oShown
    End Function

    <Fact>
    Public Sub StartUpCheckoutIsRefusedQuietlyAndWritesTheTemplates()
        ' A network type pointing at port 7070: every check below must fail without showing a
        ' dialog.
        UseLicence("Network License", "localhost", "7070")
        Dim sTemplates As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Fabrikam", "HyDraw CAD 2022", "R2022", "enu", "Template")
        ' Deleting the template folder first ensures that the 15 .dwt files counted at the end
        ' were written by this run.
        If Directory.Exists(sTemplates) Then Directory.Delete(sTemplates, True)
        Dim bResults As New List(Of Boolean)
        Dim oShown As List(Of String) = Dialogs(
            Sub()
                ' The calls of 007's clsRibbonMenu.GetLicenseNSetTimer, then its per-command gate.
                Dim oCheck As New CLicenseCheck
                bResults.Add(oCheck.CheckIfLicenseIsBorrowed(ClsCommonLicensing.oLicenseType))
                bResults.Add(oCheck.CheckIfSALicenseIsBorrowed(ClsCommonLicensing.oLicenseType, Nothing, Nothing))
                bResults.Add(oCheck.CheckIfLicenseIsAlreadyExists(ClsCommonLicensing.oLicenseType))
                bResults.Add(oCheck.CheckLicenseInHyDraw(ClsCommonLicensing.oLicenseType))
                bResults.Add(oCheck.CheckLicenseOnCommandRun(""))
            End Sub)
        ' One result per call, in call order, and every check refuses.
        Assert.Equal({False, False, False, False, False}, bResults)
        Assert.Empty(oShown)
        ' Even when refused, the text "Network License" is still mapped into the shared model.
        Assert.Equal(Model.NetworkLicense, ClsCommonLicensing.oLicenseType)
        Assert.Equal(15, Directory.GetFiles(sTemplates, "*.dwt").Length)
    End Sub

    <Fact>
    Public Sub CommandGateWithNoLicenceShowsTheOptionsDialogOnceAndReturnsFalse()
        ' Empty settings leave no licence type chosen, so the gate asks the user through the
        ' options form instead of failing quietly.
        UseLicence("", "", "")
        Dim bPassed As Boolean = True
        Dim oShown As List(Of String) = Dialogs(
            Sub()
                Dim oCheck As New CLicenseCheck
                ' Follows the order of the start-up test above, where this call comes before the
                ' gate.
                oCheck.CheckIfLicenseIsAlreadyExists(ClsCommonLicensing.oLicenseType)
                bPassed = oCheck.CheckLicenseOnCommandRun("")
            End Sub)
        Assert.False(bPassed)
        Assert.Single(oShown)
        ' The options form is not a message box, so Dialogs records its class name after the bar.
        Assert.EndsWith("|LicenseOptionsHyDraw", oShown(0))
    End Sub

    <Fact>
    Public Sub OptionsDialogOffersAnExpiredTrialAndEndsApplyRefused()
        UseLicence("", "", "")
        Dim oForm As New LicenseOptionsHyDraw(False)
        ' With empty settings the trial is reported as expired, and Apply stays disabled until a
        ' complete network choice is made below.
        oForm.RbtnTrial.Checked = True
        Assert.Equal(oRes.GetString("YourTrialLicenseIsExpired"), oForm.LblDescription.Text)
        Assert.False(oForm.btnApply.Enabled)
        oForm.rbtnNetworkLocal.Checked = True
        oForm.RbnLicNetworkLocal.Checked = True
        oForm.TxtServerName.Text = "localhost"
        oForm.txtPortNumber.Text = "7070"
        Assert.True(oForm.btnApply.Enabled)
        ' The handler is called directly rather than through a click, so its message box is caught
        ' by Dialogs.
        Dim oShown As List(Of String) = Dialogs(Sub() oForm.btnApply_Click(Nothing, EventArgs.Empty))
        Assert.Single(oShown)
        Assert.StartsWith(HyDrawLicenseManagerSettings.Common.MsgBoxCaption & "|" & oRes.GetString("LicenseActivationFailed"), oShown(0))
        ' A refused activation leaves DialogResult at None, so the form would stay open, and the
        ' stored type stays empty, so nothing is saved.
        Assert.Equal(DialogResult.None, oForm.DialogResult)
        Assert.Null(HyDrawCAD2022_LicenseCheck.Common.acquiredLicense)
        Assert.Equal("", oUtil.LicenseType)
        oForm.Dispose()
    End Sub

    <Fact>
    Public Sub OptionsDialogRefusesAnEmptyServerAndNeedsNoPortForSingleUser()
        UseLicence("", "", "")
        Dim oForm As New LicenseOptionsHyDraw(False)
        oForm.rbtnNetworkLocal.Checked = True
        oForm.RbnLicNetworkLocal.Checked = True
        oForm.txtPortNumber.Text = "7070"
        ' A server name of only spaces counts as empty: Apply is disabled, yet calling the handler
        ' directly still validates and shows the prompt.
        oForm.TxtServerName.Text = "  "
        Assert.False(oForm.btnApply.Enabled)
        Dim oShown As List(Of String) = Dialogs(Sub() oForm.btnApply_Click(Nothing, EventArgs.Empty))
        Assert.Equal({HyDrawLicenseManagerSettings.Common.MsgBoxCaption & "|" & oRes.GetString("EnterServerNameIPAddress") & oRes.GetString("AS4")}, oShown)
        oForm.rbtnStandAlone.Checked = True
        oForm.TxtServerName.Text = "ABC-123"
        ' Stand-alone with a machine name enables Apply even though the port is blank.
        oForm.txtPortNumber.Text = ""
        Assert.True(oForm.btnApply.Enabled)
        oForm.Dispose()
    End Sub

    ''' <summary>
    ''' The lower-case "network, local" shows that the mapping ignores case, and any unrecognised
    ''' text falls back to the trial model.
    ''' </summary>
    <Theory>
    <InlineData("Network License", Model.NetworkLicense)>
    <InlineData("network, local", Model.Network_Local)>
    <InlineData("Stand-Alone", Model.MachineLocked)>
    <InlineData("Network, Cloud", Model.Cloud)>
    <InlineData("Anything else", Model.TrialLicense)>
    Public Sub LicenceTypeTextMapsToItsModel(ByVal sType As String, ByVal eModel As Model)
        UseLicence(sType, "", "")
        Dim eMapped As Model
        ' eMapped starts at the enum's default and is set only through the argument, so the
        ' equality check proves the method writes the model back by reference as well as into
        ' oLicenseType.
        Assert.False(New CLicenseCheck().CheckIfLicenseIsBorrowed(eMapped))
        Assert.Equal(eModel, eMapped)
        Assert.Equal(eModel, ClsCommonLicensing.oLicenseType)
    End Sub

    <Fact>
    Public Sub LicenceManagerShowsTheRefusedNetworkLicenceAndItsButtonsBehave()
        UseLicence("Network License", "localhost", "7070")
        Dim oForm As New FLicenseSettings(True)
        Dim oShown As List(Of String) = Dialogs(
            Sub()
                oForm.Show()
                ' Borrowing on a network licence raises two message boxes in turn: first one
                ' ending with the library's emptyIdentity text, then the refusal to borrow.
                oForm.cmdGetBorrow.PerformClick()
            End Sub)
        ' Hosted, the in-use count counts this program's own seat: 0 - (0 - 1).
        Assert.Equal({"NA", "1", "7070", oRes.GetString("Active")}, {oForm.TxtTotalLicense.Text, oForm.TxtLicenseInUse.Text, oForm.TxtPortOrExpDate.Text, oForm.TxtLicenseStatus.Text})
        Assert.Equal(2, oShown.Count)
        Assert.EndsWith(HyDrawCAD2022_LicenseCheck.Common.emptyIdentity, oShown(0))
        Assert.EndsWith(oRes.GetString("BorrowIsNotAllowedForThisNetworkLicenseServer"), oShown(1))
        ' Change licence opens the options form modally; after Dialogs closes it, the status reads
        ' N/A and IsExitHyDraw is set.
        oShown = Dialogs(Sub() oForm.BtnChangeLicense.PerformClick())
        Assert.EndsWith("|LicenseOptionsHyDraw", Assert.Single(oShown))
        Assert.Equal({"N/A", "True"}, {oForm.TxtLicenseStatus.Text, oForm.IsExitHyDraw.ToString()})
        oForm.Close()
    End Sub

    <Fact>
    Public Sub InstalledUpdatesListsTheUpdatesOfItsRegistryKeyNewestBuildFirst()
        Dim sFolder As String = Path.GetDirectoryName(GetType(InstalledUpdates).Assembly.Location)
        Dim sConfig As String = Path.Combine(sFolder, "HyDrawCAD DataInterface.dll.config")
        ' The dialog reads the config of the data-interface assembly beside it (which must exist);
        ' where part 004 is not built there, an empty file and a config stand for them.
        Dim sDataInterface As String = Path.Combine(sFolder, "HyDrawCAD DataInterface.dll")
        ' Records whether this test creates the files, so the Finally block deletes only what it
        ' wrote.
        Dim bOwnConfig As Boolean = Not File.Exists(sDataInterface)
        If bOwnConfig Then File.WriteAllText(sDataInterface, "")
        If bOwnConfig Then File.WriteAllText(sConfig, "<configuration><appSettings><add key=""ReleaseYear"" value=""2022""/><add key=""HyDrawRegistryCode"" value=""TEST""/></appSettings></configuration>")
        Dim oSettings = Configuration.ConfigurationManager.OpenExeConfiguration(sDataInterface).AppSettings.Settings
        ' The key path is built from the config's two appSettings; CreateSubKey opens the key if
        ' it already exists, and writing under LocalMachine needs rights to do so.
        Dim oKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\VEST\HyDraw\R" & oSettings("ReleaseYear").Value & "\HyDraw-" & oSettings("HyDrawRegistryCode").Value & "\HyDrawVariable")
        ' As text, 22.1.10 sorts before 22.1.9, but by number it comes after, so the expected
        ' order shows the list sorts builds numerically, newest first.
        Dim oUpdates = {({"TestUpdate1", "HyDraw CAD 2022 Service Pack 1 EN", "22.1.9"}), ({"TestUpdate2", "HyDraw CAD 2022 Service Pack 2 EDITION IT", "22.1.10"})}
        Try
            For Each sUpdate In oUpdates
                Using oUpdate As RegistryKey = oKey.CreateSubKey(sUpdate(0))
                    oUpdate.SetValue("Name", sUpdate(1))
                    oUpdate.SetValue("BuildNumber", sUpdate(2))
                    oUpdate.SetValue("InstallationDate", "2022-06-01")
                End Using
            Next
            Dim oForm As New InstalledUpdates
            Assert.Empty(Dialogs(Sub() oForm.Show()))
            Dim oRows = oForm.DGVHistory.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(0).Value & "|" & r.Cells(1).Value)
            ' The shown names drop the product prefix and the final language word, which is why
            ' the second keeps EDITION.
            Assert.Equal({"Service Pack 2 EDITION|22.1.10", "Service Pack 1|22.1.9"}, oRows)
            oForm.Close()
        Finally
            For Each sUpdate In oUpdates
                ' With False, deleting a subkey that was never created does not throw, so cleanup
                ' still runs when setup failed partway.
                oKey.DeleteSubKey(sUpdate(0), False)
            Next
            If bOwnConfig Then File.Delete(sConfig)
            If bOwnConfig Then File.Delete(sDataInterface)
        End Try
    End Sub

End Class
