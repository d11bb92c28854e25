Imports HyDrawCAD2022_Utility
Imports System
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports Autodesk.AutoCAD.EditorInput
Imports VestLocalization

''' <summary>
''' Shows the manufacturers offered by the online data service as a checklist, pre-checked from the
''' locally saved XML settings, and writes the user's choices back to that file on OK.
''' ShowSettingsOption must run first: it sets the settings path, loads or creates the settings
''' object, fills the list and shows the dialog modally. BtnOK_Click then rebuilds the saved
''' manufacturer array from the list and serializes it to the same path. SelectAll keeps the "All"
''' entry at index 0 in step with the others, and is detached whenever the code itself changes check
''' states.
''' </summary>
Public Class ManufacturerNames
    Shared resManager As New ResManager
    Private path As String
    Private mvarManufacturers As Manufacturer
    Private mvarVESTOnlineDataSettings As ManufacturersSettings
    Private HyDrawSerialNo As String
    Private oIsUserOnlineData As Boolean

    Public Sub New(ByVal SerialNo As String, ByVal IsUserOnlineData As Boolean)


        ' This call is required by the designer.
        InitializeComponent()
        HyDrawSerialNo = SerialNo
        oIsUserOnlineData = IsUserOnlineData
        ' Add any initialization after the InitializeComponent() call.
        AddHandler chkLstBxManufacturers.ItemCheck, AddressOf Me.SelectAll
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Public Function ShowSettingsOption() As DialogResult
        Dim DResult As DialogResult = DialogResult.Cancel

        Dim HyDrawService As New HyDrawComponentDataService
        Dim oCUtility As New HyDrawCAD2022_Utility.CUtility

        path = oCUtility.LocalSettingsPath & "\OnlineDataAccessSettings.xml"

        Dim dtmanufacturers As New DataTable


        Cursor = Cursors.WaitCursor
        Try
            ' A failing service call is reported and the dialog is not shown.
            dtmanufacturers = HyDrawService.GetManufacturersService(HyDrawSerialNo, oIsUserOnlineData)

        Catch ex As System.Exception
            Cursor = Cursors.Default
            MsgBox(ex.Message, , Me.Text)
            Return DResult
        End Try

        ' Tells whether the saved file records IsChecked per manufacturer; below, this decides
        ' whether a name found in the file counts as selected on its own.
        Dim bIsAttributeExists As Boolean = IsNodeExists(path)

        Cursor = Cursors.Default
        If dtmanufacturers Is Nothing Then
            ' This path returns the function's default value, DialogResult.None, because DResult
            ' is not returned here.
            Exit Function
        End If

        Try
            If System.IO.File.Exists(path) Then
                Dim oSerialize As XmlSerializer = New XmlSerializer(GetType(ManufacturersSettings))
                Using oStreamReader As StreamReader = New StreamReader(path)
                    mvarVESTOnlineDataSettings = CType(oSerialize.Deserialize(oStreamReader), ManufacturersSettings)
                End Using
            Else
                mvarVESTOnlineDataSettings = New ManufacturersSettings
            End If
        Catch ex As System.Exception
            mvarVESTOnlineDataSettings = New ManufacturersSettings
        End Try

        ' Items are added with their check state below; without detaching, each Add would run
        ' SelectAll.
        RemoveHandler chkLstBxManufacturers.ItemCheck, AddressOf Me.SelectAll
        Dim IsCheckAll As Boolean = True 'to find check all
        '*********add from datatable to checklistbox for Count>1 

        If dtmanufacturers.Rows.Count > 1 Then
            ' The "All" entry sits at index 0, which the check at the end and the index-1 start in
            ' SelectAll rely on.
            chkLstBxManufacturers.Items.Add(resManager.GetString("All"))
        End If
        For i As Integer = 0 To dtmanufacturers.Rows.Count - 1
            Dim Manufacturer As String
            ' Column 1 of each service row holds the manufacturer name.
            Manufacturer = dtmanufacturers.Rows(i)(1).ToString
            Dim bIsSelected As Boolean = False
            For j As Integer = 0 To mvarVESTOnlineDataSettings.Manufacturers.Count - 1
                ' Names match case-insensitively. Example: the file holds A with IsChecked true
                ' and B with false, and the service returns A, B and C; A is checked, B and C are
                ' not, so IsCheckAll ends false and "All" stays unchecked.
                If mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(j).Name.ToUpper(resManager.GetEnCurrentCulture) = Manufacturer.ToUpper(resManager.GetEnCurrentCulture) Then
                    If bIsAttributeExists = True Then
                        If mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(j).IsChecked = True Then
                            bIsSelected = True
                            Exit For
                        End If
                    Else
                        bIsSelected = True
                        Exit For
                    End If
                End If
            Next
            If Not bIsSelected = True Then
                IsCheckAll = False
            End If


            chkLstBxManufacturers.Items.Add(Manufacturer, bIsSelected)
        Next
        If IsCheckAll And chkLstBxManufacturers.Items.Count > 0 Then
            chkLstBxManufacturers.SetItemChecked(0, True)
        ElseIf chkLstBxManufacturers.Items.Count > 0 Then
            chkLstBxManufacturers.SetItemChecked(0, False)
        End If
        AddHandler chkLstBxManufacturers.ItemCheck, AddressOf Me.SelectAll
        '***********************

        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(Me)

        DResult = DialogResult

        Return DResult
    End Function

    Public Function IsNodeExists(ByVal pathToXMLFile As String) As Boolean
        Try


            Dim xmlDoc As New XmlDocument()
            ' With no resolver, loading does not fetch external DTDs or entities.
            xmlDoc.XmlResolver = Nothing

            If My.Computer.FileSystem.FileExists(pathToXMLFile) Then
                xmlDoc.Load(pathToXMLFile)
                Dim root As XmlElement = xmlDoc.DocumentElement
                ' Any occurrence of the text in the root's contents counts, whether as an
                ' attribute name or elsewhere.
                If root.InnerXml.Contains("IsChecked") Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If
        Catch ex As Exception
            ' Nothing converts to False for a Boolean, so a file that cannot be read is treated as
            ' lacking IsChecked.
            Return Nothing
        End Try
    End Function


    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click

        Dim size As Integer = 0

        size = chkLstBxManufacturers.Items.Count


        Dim ItemsCount As Integer = chkLstBxManufacturers.CheckedItems.Count
        If ItemsCount = 0 Then
            MsgBox(resManager.GetString("NoManufacturerSelected"), , Me.Text)
            ' Resetting DialogResult keeps the form open, since BtnOK would otherwise close it
            ' with OK.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        Dim arrManufactures As Manufacturer() = mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames

        ' ReDim Preserve makes a new array of the list's length, so it must be assigned back
        ' below; every slot is then overwritten in list order, including the "All" entry when
        ' shown.
        ReDim Preserve arrManufactures(size - 1)



        For i As Integer = 0 To size - 1
            Dim oManufacturer As New Manufacturer
            oManufacturer.Name = chkLstBxManufacturers.Items(i).ToString


            Dim check As Boolean = chkLstBxManufacturers.CheckedItems.Contains(chkLstBxManufacturers.Items(i))


            If check = True Then
                oManufacturer.IsChecked = True
            Else
                oManufacturer.IsChecked = False
            End If
            arrManufactures(i) = oManufacturer
        Next

        mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames = arrManufactures

        ' Uses the path set by ShowSettingsOption and replaces the file's contents.
        WriteManufacturerSetttings()
        Me.Close()
    End Sub


    Private Sub SelectAll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        Dim UncheckedItmCnt As Integer = 0
        Dim FirstItemFlag As Boolean = True

        ' sender is the list box, so its Text is the text of the selected item, the entry being
        ' toggled.
        If sender.text = resManager.GetString("All") And e.NewValue = CheckState.Checked Then
            RemoveHandler chkLstBxManufacturers.ItemCheck, AddressOf Me.SelectAll
            For i As Integer = 0 To chkLstBxManufacturers.Items.Count - 1

                chkLstBxManufacturers.SetItemChecked(i, True)

            Next
            AddHandler chkLstBxManufacturers.ItemCheck, AddressOf Me.SelectAll
        ElseIf sender.text = resManager.GetString("All") And e.NewValue = CheckState.Unchecked Then
            RemoveHandler chkLstBxManufacturers.ItemCheck, AddressOf Me.SelectAll
            For i As Integer = 0 To chkLstBxManufacturers.Items.Count - 1

                chkLstBxManufacturers.SetItemChecked(i, False)

            Next
            AddHandler chkLstBxManufacturers.ItemCheck, AddressOf Me.SelectAll
        Else
            ' ItemCheck fires before the new state is applied, so these reads give old states and
            ' the clicked item's change is known only from e.NewValue.
            For i As Integer = 1 To chkLstBxManufacturers.Items.Count - 1

                If chkLstBxManufacturers.GetItemChecked(i) Then
                    If FirstItemFlag = True Then
                        FirstItemFlag = True
                    End If
                Else
                    FirstItemFlag = False
                    UncheckedItmCnt = UncheckedItmCnt + 1
                End If
            Next

            ' If every manufacturer was checked, unchecking one clears "All"; if exactly one was
            ' unchecked, checking an item sets it. Example: three manufacturers with two checked;
            ' checking the third gives a count of 1 and NewValue Checked, so "All" becomes
            ' checked.
            If FirstItemFlag = True Then
                If e.NewValue = CheckState.Unchecked Then FirstItemFlag = False
            Else
                If UncheckedItmCnt = 1 Then
                    If e.NewValue = CheckState.Checked Then FirstItemFlag = True
                End If
            End If

            RemoveHandler chkLstBxManufacturers.ItemCheck, AddressOf Me.SelectAll
            ' Detached so setting index 0 does not re-enter this handler.
            chkLstBxManufacturers.SetItemChecked(0, FirstItemFlag)
            AddHandler chkLstBxManufacturers.ItemCheck, AddressOf Me.SelectAll

        End If

    End Sub


    Private Sub WriteManufacturerSetttings()
        Dim oserializer As XmlSerializer = New XmlSerializer(GetType(ManufacturersSettings))
        Dim oStreamWriter As New StreamWriter(path)
        oserializer.Serialize(oStreamWriter, mvarVESTOnlineDataSettings)
        oStreamWriter.Close()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub

    Private Sub ManufacturerNames_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
