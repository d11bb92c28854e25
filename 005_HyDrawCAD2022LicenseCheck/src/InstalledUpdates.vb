Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports VestLocalization

''' <summary>
''' Dialog that reads update subkeys from a machine registry path built from two settings in a
''' sibling config file, fills a three-column grid sorted by numeric build number from highest to
''' lowest, then localizes its texts and sizes itself to either the grid or the no-update label.
''' </summary>
Public Class InstalledUpdates

    ''' <summary>
    ''' Varibale used for resource manager for localization
    ''' </summary>
    Private Shared resourceManager As ResManager

    ''' <summary>
    ''' It will have part of the Registry Path which is not existing in Installed setup.
    ''' </summary>
    Private rmvdPart As String = String.Empty

    ''' <summary>
    ''' provides data to remove extra spaces in Registry keys.
    ''' </summary>
    Private Shared ReadOnly rmoveSpaces As New Regex("\s+")

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Set Resource Manager for localization
    ''' </summary>
    Private Shared Sub SetResManager()
        ' The field is Shared, so every load replaces the manager that any other instance of this
        ' form was using.
        resourceManager = New ResManager
    End Sub

    ''' <summary>
    ''' On load of form
    ''' </summary>
    ''' <param name="sender">Sender object</param>
    ''' <param name="e">Event arguments</param>
    Private Sub BuildHistory_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Rows must be filled before the localization block, because the Rows.Count test below
        ' decides between grid mode and label mode.
        ReadHyDrawUpdates()
        'For Localization
        SetResManager()
        resourceManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        DGVHistory.Columns(0).HeaderText = resourceManager.GetString("Name")
        DGVHistory.Columns(1).HeaderText = resourceManager.GetString("BuildNumber")
        DGVHistory.Columns(2).HeaderText = resourceManager.GetString("InstallationDate")
        Me.Text = resourceManager.GetString("InstalledUpdates")
        ' An empty grid covers a missing key, a key with no usable subkeys, and any exception
        ' swallowed in ReadHyDrawUpdates.
        If DGVHistory.Rows.Count < 1 Then
            DGVHistory.Visible = False
            lblResultStatus.Visible = True
            lblResultStatus.Text = resourceManager.GetString("NoUpdateInstalledForHyDrawCAD2022")
            ' The panel height is 50 logical pixels scaled by DPI, e.g. 75 at 144 DPI (50 × 1.5).
            PanelTop.Size = New Size(lblResultStatus.Width, Math.Round(ChangeDimValueAccordingToDPI(50, Me)))
            ' The 16 and 32 scaled pixels are added to the client-sized panels to get the outer
            ' form width and height.
            Me.Size = New Size(Math.Round(PanelTop.Width + ChangeDimValueAccordingToDPI(16, Me)), Math.Round(PanelTop.Height + PanelBtm.Height + ChangeDimValueAccordingToDPI(32, Me)))
        Else
            DGVHistory.Visible = True
            lblResultStatus.Visible = False
            ' The height is capped at seven rows, e.g. 10 updates still size the panel for 7.
            Dim rowCount As Integer = If(DGVHistory.Rows.Count > 7, 7, DGVHistory.Rows.Count)
            ' With a row height of 22, three rows and a header of 23, the grid height is 22 × 3 +
            ' 23 = 89.
            Dim gridHeight As Integer = DGVHistory.Rows(0).Height * rowCount + DGVHistory.ColumnHeadersHeight
            PanelTop.Size = New Size(DGVHistory.Width, CInt(gridHeight + ChangeDimValueAccordingToDPI(13, Me)))
            Me.Size = New Size(Math.Round(PanelTop.Width + ChangeDimValueAccordingToDPI(16, Me)), Math.Round(PanelTop.Height + PanelBtm.Height + ChangeDimValueAccordingToDPI(39, Me)))
            ' Clears the selection so no row starts highlighted when the dialog opens.
            DGVHistory.ClearSelection()
        End If
    End Sub

    ''' <summary>
    ''' Read HyDraw version info from registry
    ''' Below Code taken from HyDrawDebugReport
    ''' </summary>
    Private Sub ReadHyDrawUpdates()
        ' Any failure while reading, including a bad date or a duplicate build number, ends in the
        ' Catch below and adds no rows.
        Try
            Dim hydVersDate As String = String.Empty
            ' If GetProductDetails returns its empty array, indexing it throws and control goes to
            ' the Catch.
            Dim productDetails As String() = GetProductDetails()
            Dim hydRelYar As String = productDetails(0) 'Release Year
            Dim hydRegCode As String = productDetails(1) 'Registry Code
            ' The regex strips all whitespace from the whole path, so blanks inside the release
            ' year or registry code disappear as well.
            Dim regKeyPath As String = rmoveSpaces.Replace("SOFTWARE\VEST\HyDraw\R" & hydRelYar & "\HyDraw-" & hydRegCode & "\HyDrawVariable", String.Empty)
            Dim regKey As Microsoft.Win32.RegistryKey = OpenRegKey(regKeyPath, Nothing)
            ' OpenRegKey builds rmvdPart up during its recursion, so it is reset here before the
            ' next lookup starts.
            rmvdPart = String.Empty
            ' Each subkey under the key is treated as one installed update.
            If Not regKey Is Nothing AndAlso regKey.SubKeyCount > 0 Then
                Dim lstOfBldNmbr As New Dictionary(Of String, Double) 'For Sorting
                Dim lstUpdates As New Dictionary(Of String, String()) 'Stores details of updates
                For Each regKeyName As String In regKey.GetSubKeyNames()
                    Dim regSubKey As Microsoft.Win32.RegistryKey = regKey.OpenSubKey(regKeyName)
                    ' Subkeys with no values are skipped.
                    If regSubKey.GetValueNames().Count > 0 Then
                        Dim sName As String = regSubKey.GetValue("Name")
                        ' Removes the product prefix with the release year, plus the language words
                        ' "EN" and "IT", e.g. "HyDraw CAD 2022 SP1 EN" becomes "SP1".
                        sName = Regex.Replace(sName.Replace("HyDraw CAD " + hydRelYar, String.Empty), "\b(EN|IT)\b", String.Empty).Trim()
                        Dim sVersion As String = regSubKey.GetValue("BuildNumber")
                        ' The short-date string converts back to a Date, which drops the time
                        ' part; storing it in the String array below turns it into text again
                        ' using the current culture.
                        Dim sDate As Date = Convert.ToDateTime(regSubKey.GetValue("InstallationDate")).ToShortDateString
                        ' Build number is the key of both dictionaries, so a second subkey with
                        ' the same BuildNumber throws on Add.
                        lstOfBldNmbr.Add(sVersion, GetBuildNumberwithoutDot(sVersion))
                        lstUpdates.Add(sVersion, {sName, sDate})
                    End If
                Next
                'Arranging updates details on DataGridView in descending order
                Dim resultDict As Object = lstOfBldNmbr.OrderByDescending(Function(entry) entry.Value).ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value)
                If lstOfBldNmbr.Count > 0 Then
                    ' AddDataInDGV adds rows in the order it enumerates this sorted dictionary,
                    ' e.g. "1.3.10" (1310) comes before "1.3.4" (134).
                    AddDataInDGV(resultDict, lstUpdates)
                End If
                lstOfBldNmbr = Nothing
                lstUpdates = Nothing
            End If
        Catch ex As Exception
            ' Shows only the exception text to the user; the form still opens.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' If displaying result in number then removing all special characters from string (e.g. "1.3.4" to 134)
    ''' </summary>
    ''' <param name="buildnumber">string of derived Build Nmbr</param>
    ''' <returns></returns>
    Private Function GetBuildNumberwithoutDot(ByVal buildnumber As String) As Double
        ' Null, empty or whitespace input gives 0.
        If Not String.IsNullOrWhiteSpace(buildnumber) Then
            Dim rgx As New Regex("[^0-9]")
            buildnumber = rgx.Replace(buildnumber, "")
            Return Convert.ToDouble(buildnumber)
        End If
        Return 0.0
    End Function

    ''' <summary>
    ''' Returns True when the "Updates" value on the product key holds at least one "/", e.g. "a/b"
    ''' gives True and "a" gives False; any exception, such as a missing value, gives False.
    ''' </summary>
    Public Function CheckHyDrawUpdates() As Boolean
        Try
            Dim hydVersDate As String = String.Empty
            Dim productDetails As String() = GetProductDetails()
            Dim hydRelYar As String = productDetails(0) 'Release Year
            Dim hydRegCode As String = productDetails(1) 'Registry Code
            Dim regKeyPath As String = rmoveSpaces.Replace("SOFTWARE\VEST\HyDraw\R" & hydRelYar & "\HyDraw-" & hydRegCode & "\HyDrawVariable", String.Empty)
            Dim regKey As Microsoft.Win32.RegistryKey = OpenRegKey(regKeyPath, Nothing)
            rmvdPart = String.Empty
            ' Unlike ReadHyDrawUpdates, this tests values on the key itself, not its subkeys.
            If Not regKey Is Nothing AndAlso regKey.ValueCount > 0 Then
                Dim UpdateDetails As String = regKey.GetValue("Updates").ToString()
                Dim BuildNumber() As String = UpdateDetails.Split("/")
                If BuildNumber.Length > 1 Then
                    Return True
                End If
            End If
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the product release year and registry code 
    ''' </summary>
    ''' <returns>
    ''' Returns a string array in the form of {Release Year, Registry Code}. 
    ''' If unable to read product details then returns a empty string array.
    ''' </returns>
    Private Function GetProductDetails() As String()
        Dim strConfigFilePath As String = String.Empty
        Dim filePath As String = Assembly.GetExecutingAssembly.CodeBase
        filePath = New Uri(filePath).LocalPath    ' the file path of the "file:///" URL
        Dim directoryPath As String = Path.GetDirectoryName(filePath)
        ' Settings are read from the config of a DLL placed next to this assembly.
        filePath = directoryPath & "\HyDrawCAD DataInterface.dll"
        Try
            ' OpenExeConfiguration with a path loads that path plus ".config".
            Dim config As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(filePath)
            strConfigFilePath = filePath & ".config"
            If Not File.Exists(strConfigFilePath) Then Return New String() {}
            ' A missing setting throws on .Value and, through the Catch, also yields the empty
            ' array.
            Return New String() {config.AppSettings.Settings("ReleaseYear").Value.ToString.Trim(), config.AppSettings.Settings("HyDrawRegistryCode").Value.ToString.Trim()}
        Catch ex As Exception
            Return New String() {}
        End Try
    End Function

    ''' <summary>
    ''' Openes Registry Key in Registry Hive
    ''' </summary>
    ''' <param name="keyAdrs">Registry key path</param>
    ''' <param name="parentKey">Localmachine registry key</param>
    ''' <returns>Registry/SubRegistry key</returns>
    Private Function OpenRegKey(ByVal keyAdrs As String, Optional ByVal parentKey As Microsoft.Win32.RegistryKey = Nothing) As Microsoft.Win32.RegistryKey
        Try
            'open Localmachine registry
            If IsNothing(parentKey) Then
                ' On a 64-bit OS the 64-bit view is used whatever the bitness of the current
                ' process.
                Dim view = If(Environment.Is64BitOperatingSystem,
                Microsoft.Win32.RegistryView.Registry64, Microsoft.Win32.RegistryView.Registry32)
                parentKey = Microsoft.Win32.RegistryKey.OpenBaseKey(
                            Microsoft.Win32.RegistryHive.LocalMachine, view)
            End If
            'if registry key address starts w/ "\" then remove it
            keyAdrs = If(keyAdrs.StartsWith("\"), keyAdrs.Remove(0, 1), keyAdrs)
            ' Removes the parent's name, e.g. "HKEY_LOCAL_MACHINE", so a full path becomes
            ' relative to the parent.
            keyAdrs = keyAdrs.Replace(parentKey.ToString, String.Empty)
            Dim regKey As Microsoft.Win32.RegistryKey = parentKey.OpenSubKey(keyAdrs, Microsoft.Win32.RegistryKeyPermissionCheck.ReadSubTree)
            If IsNothing(regKey) Then
                'If not contains "\" and parent does not contains subkeyname then 
                'is nothing 
                If Not keyAdrs.Contains("\") Then
                    ' A single missing segment directly under the parent ends the search with
                    ' Nothing.
                    If Not parentKey.GetSubKeyNames().Contains(keyAdrs) Then
                        Return Nothing
                    End If
                End If
                ' Walks up one level: "A\B\C" becomes "A\B", and "\C" is put in front of rmvdPart;
                ' the recursion repeats until some ancestor opens.
                Dim lstItem As String = keyAdrs.Split("\").Last
                keyAdrs = keyAdrs.Replace("\" + lstItem, String.Empty)
                'If rmvdPart does not contain last item then prepends it
                If Not rmvdPart.Contains(lstItem) Then
                    rmvdPart = "\" & lstItem & rmvdPart
                End If
                Return OpenRegKey(keyAdrs, parentKey)
            Else
                If Not String.IsNullOrWhiteSpace(rmvdPart) Then
                    ' Once an ancestor opens, its path is removed from rmvdPart and the remaining
                    ' segments are tried relative to the opened key.
                    rmvdPart = rmvdPart.Replace("\" + keyAdrs, String.Empty)
                    rmvdPart = If(rmvdPart.StartsWith("\"), rmvdPart.Remove(0, 1), rmvdPart)
                    If Not rmvdPart.Equals(String.Empty) Then
                        Return OpenRegKey(rmvdPart, regKey)
                    End If
                Else
                    ' Returned directly only when no segments were peeled off.
                    Return regKey
                End If
            End If
        Catch
            ' Any exception, e.g. denied access, is reported as a missing key.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Show updates in DataGridView
    ''' </summary>
    ''' <param name="DictofBuildNumber">Dictionary 
    ''' Key=Build Number Value=Build Number without Dots</param>
    ''' <param name="Dictofupdatedetails">Dictionary
    ''' Key=Build Number Value=Array of update details(name, date)</param>
    Private Sub AddDataInDGV(ByVal DictofBuildNumber As Dictionary(Of String, Double),
                             ByVal Dictofupdatedetails As Dictionary(Of String, String()))
        For Each entry As KeyValuePair(Of String, Double) In DictofBuildNumber
            'Adding Name and Date to Gridview
            Dim rowindx As Integer = DGVHistory.Rows.Add()
            ' The build-number key links each sorted entry back to its name and date.
            Dim lstUpdtDt As String() = Dictofupdatedetails(entry.Key)
            DGVHistory.Rows(rowindx).Cells(0).Value = lstUpdtDt(0)
            DGVHistory.Rows(rowindx).Cells(1).Value = entry.Key
            DGVHistory.Rows(rowindx).Cells(2).Value = lstUpdtDt(1)
        Next
    End Sub

    ''' <summary>
    ''' Change the dimension values according to the DPI value
    ''' </summary>
    ''' <param name="Value">Value to be changed</param>
    ''' <param name="oControl">Control for which dimension is to be considered</param>
    ''' <returns></returns>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As Control) As Double
        Try
            If Not oControl Is Nothing Then
                Dim g As Graphics = oControl.CreateGraphics()
                ' 96 DPI is the unscaled baseline, e.g. at 120 DPI the factor is 1.25, so 16
                ' becomes 20.
                Dim currentDpi As Double = (g.DpiX / 96)
                ' Assigning to the function name sets the return value; if CreateGraphics throws,
                ' the function returns 0.
                ChangeDimValueAccordingToDPI = Value * currentDpi
                g.Dispose()
            Else
                ' With no control, the value is returned unchanged.
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception

        End Try
    End Function

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' Sets OK explicitly so a caller using ShowDialog gets OK back.
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' KeyPreview is set in the designer, so Escape reaches the form even when a child control has
    ''' focus.
    ''' </summary>
    Private Sub FAbout_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Closing without setting DialogResult makes a modal ShowDialog return Cancel.
            Me.Close()
        End If
    End Sub
End Class
