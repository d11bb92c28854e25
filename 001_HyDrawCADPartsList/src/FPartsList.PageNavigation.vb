#Region "Imports"

Imports System.Windows.Forms
Imports System.Data.OleDb


Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports HyDrawCAD_DataInterface
Imports HyDrawCAD_CommonFunction.CommonFunction
Imports HyDrawCAD_ObjectsManager.ObjectsManager
Imports HyDrawCAD_ObjectsManager.HyDrawEntityManager

Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_InsertSymbol
Imports VestLocalization
Imports VestLocalization.VestLocalizer
Imports oLicense

#End Region

Partial Public Class FPartsList
    Inherits Form

#Region "Class Level Variablaes"

    ''' <summary>
    ''' Shared reference to the open form, cleared in FPartsList_Disposed.
    ''' </summary>
    Private Shared myInstance As FPartsList

#End Region

#Region "Controls"
#End Region

#Region ""
    ''' <summary>
    ''' Writes xmlStr as XData on oEntity inside the caller's open transaction. The application name
    ''' is registered first, because AutoCAD rejects XData whose application name is not in the
    ''' RegApp table.
    ''' </summary>
    Friend Shared Sub AddXDataToEntity(oTrans As Transaction, acDocument As Document, AppName As String, oEntity As Entity, xmlStr As String)

        RegisterXDataApp(acDocument, oTrans, AppName)


        Dim returnedData As ResultBuffer = GetBufferFromString(xmlStr, AppName)

        ' The entity may have been opened for read, so it must be upgraded to write before XData
        ' is assigned.
        oEntity.UpgradeOpen()
        oEntity.XData = returnedData

    End Sub
    ''' <summary>
    ''' Adds AppName to the drawing's RegApp table only if it is absent, so calling this repeatedly
    ''' with the same name creates no duplicates.
    ''' </summary>
    Friend Shared Sub RegisterXDataApp(acDocument As Document, oTrans As Transaction, AppName As String)
        Dim acRegAppTbl As RegAppTable
        ' GetObject needs an active transaction, which is why oTrans must already be started by
        ' the caller.
        acRegAppTbl = acDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        If acRegAppTbl.Has(AppName) = False Then
            Dim acRegAppTblRec As New RegAppTableRecord()
            acRegAppTblRec.Name = AppName
            acRegAppTbl.Add(acRegAppTblRec)
            ' Hands the new record to the transaction, so it is committed or rolled back together
            ' with the rest of the caller's changes.
            oTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
        End If
    End Sub


    ''' <summary>
    ''' Builds an XData buffer: the application name comes first (code 1001), then the UTF-8 bytes
    ''' of Str split into binary chunks (code 1004), because a single XData binary chunk may hold at
    ''' most 127 bytes.
    ''' </summary>
    Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
        Dim Rb As New ResultBuffer
        Rb.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, AppName))

        Dim objAsciiEncoding As New System.Text.UTF8Encoding
        Dim strConvert As Byte() 'To convert str to byte array
        Dim TempArray() As Byte = New Byte(126) {} 'Must be an array of 127
        'The FOR Loop is the next important thing.
        'This allows you to assign a whole string ranges from 0 to 127 bytes long.
        'To assign a longer string, take note of the following conditions

        Dim tempIntArrStart As Integer = 0
        strConvert = objAsciiEncoding.GetBytes(Str)
        ' The bound is a Double that VB rounds to Integer, and the inner guards stop anything past
        ' the end from being added. For a 300-byte string the bound is 299/127 = 2.35, which
        ' rounds to 2. The three passes then add chunks of 127, 127 and 46 bytes.
        For i As Integer = 0 To (strConvert.Length - 1) / 127
            ' Full chunks are taken while more than 127 bytes remain past the start offset. The
            ' last, shorter piece goes to the Else branch.
            If tempIntArrStart < strConvert.Length - 127 Then
                Array.Copy(strConvert, tempIntArrStart, TempArray, 0, 127)
                Rb.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, TempArray))
                tempIntArrStart += 127
            Else
                If tempIntArrStart < strConvert.Length Then
                    Dim tempintlength As Integer = strConvert.Length - tempIntArrStart
                    ' The final chunk gets an array sized to exactly the remaining bytes, so no
                    ' trailing zero bytes are stored.
                    TempArray = New Byte(tempintlength - 1) {}
                    Array.Copy(strConvert, tempIntArrStart, TempArray, 0, tempintlength)
                    Rb.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, TempArray))
                    tempIntArrStart += 127
                End If
            End If
        Next

        Return Rb
    End Function


    ''' <summary>
    ''' Sets up row styles and per-column text alignment on the inserted drawing table, using
    ''' AlignmentHashTable. HeadingStyle must be "Above" or "Below"; any other value changes
    ''' nothing.
    ''' </summary>
    Private Sub SetAllignmentForCell(ByRef partsListTable As Table, ByVal HeadingStyle As String)
        Try
            If HeadingStyle = "Above" Then
                ' Heading on top: row 0 is the header, and row 1 is styled as data and receives
                ' the column alignments.
                partsListTable.Rows(0).Style = "_HEADER"
                partsListTable.Rows(1).Style = "_DATA"
                ' Stops at ColumnCount - 4, skipping the last three grid columns, which
                ' ButtNext_Click hides.
                For i As Integer = 0 To DataGridPartsList.ColumnCount - 4
                    Dim A As Integer = 0
                    If AlignmentHashTable.Contains("Key" & DataGridPartsList.Columns(i).Name.ToUpper(resManager.GetEnCurrentCulture)) Then
                        A = AlignmentHashTable.Item("Key" & DataGridPartsList.Columns(i).Name.ToUpper(resManager.GetEnCurrentCulture))
                    End If
                    Select Case A
                        Case 0
                            partsListTable.Cells(1, i).Alignment = CellAlignment.MiddleLeft
                        Case 1
                            partsListTable.Cells(1, i).Alignment = CellAlignment.MiddleCenter
                        Case 2
                            partsListTable.Cells(1, i).Alignment = CellAlignment.MiddleRight
                        Case Else
                            partsListTable.Cells(1, i).Alignment = CellAlignment.MiddleLeft
                    End Select
                Next
            ElseIf HeadingStyle = "Below" Then
                ' Heading at the bottom: the last row is the header. Row 0 and the second-to-last
                ' row are styled as data, and both receive the column alignments.
                partsListTable.Rows(partsListTable.Rows.Count - 1).Style = "_HEADER"
                partsListTable.Rows(partsListTable.Rows.Count - 2).Style = "_DATA"
                partsListTable.Rows(0).Style = "_DATA"
                For i As Integer = 0 To DataGridPartsList.ColumnCount - 4
                    Dim A As Integer = 0
                    If AlignmentHashTable.Contains("Key" & DataGridPartsList.Columns(i).Name.ToUpper(resManager.GetEnCurrentCulture)) Then
                        A = AlignmentHashTable.Item("Key" & DataGridPartsList.Columns(i).Name.ToUpper(resManager.GetEnCurrentCulture))
                    End If
                    Select Case A
                        Case 0
                            partsListTable.Cells(0, i).Alignment = CellAlignment.MiddleLeft
                            partsListTable.Cells(partsListTable.Rows.Count - 2, i).Alignment = CellAlignment.MiddleLeft
                        Case 1
                            partsListTable.Cells(0, i).Alignment = CellAlignment.MiddleCenter
                            partsListTable.Cells(partsListTable.Rows.Count - 2, i).Alignment = CellAlignment.MiddleCenter
                        Case 2
                            partsListTable.Cells(0, i).Alignment = CellAlignment.MiddleRight
                            partsListTable.Cells(partsListTable.Rows.Count - 2, i).Alignment = CellAlignment.MiddleRight
                        Case Else
                            partsListTable.Cells(0, i).Alignment = CellAlignment.MiddleLeft
                            partsListTable.Cells(partsListTable.Rows.Count - 2, i).Alignment = CellAlignment.MiddleLeft
                    End Select
                Next
            End If
        Catch exception As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(exception.Message())
        End Try
    End Sub
    ''' <summary>
    ''' Gives data, title and header rows the same textHeight.
    ''' </summary>
    Private Sub UpdateTableStyleProperties(ByRef acTableStyle As TableStyle)
        acTableStyle.SetTextHeight(textHeight, RowType.DataRow)
        acTableStyle.SetTextHeight(textHeight, RowType.TitleRow)
        acTableStyle.SetTextHeight(textHeight, RowType.HeaderRow)
    End Sub

    ''' <summary>
    ''' Applies one margin value to all four sides of the data, title and header cell styles. For
    ''' example, an imperial drawing gets 0.04 on every side, and anything else gets 1.0.
    ''' </summary>
    Private Sub updatetablecellmargin(ByRef acTableStyle As TableStyle)
        Dim DistValue As Double = 1.0
        If DrawingUnit = HyDrawCAD2022_Utility.Settings.EnumDrawingLengthUnit.imperial Then
            DistValue = 0.04
        End If
        acTableStyle.SetMargin(CellMargins.Top, DistValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Bottom, DistValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Left, DistValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Right, DistValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Top, DistValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Bottom, DistValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Left, DistValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Right, DistValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Top, DistValue, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Bottom, DistValue, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Left, DistValue, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Right, DistValue, "_HEADER")
    End Sub
    ''' <summary>
    ''' Prepares a table style for the parts list in one call: localized description, title row
    ''' suppressed, then the same text heights and margins that UpdateTableStyleProperties and
    ''' updatetablecellmargin set separately.
    ''' </summary>
    Private Sub SetTableStyleProperties(ByVal acTableStyle As TableStyle)
        acTableStyle.Description = resManager.GetString("StyleForHydrawPartsList")
        acTableStyle.IsTitleSuppressed = True
        acTableStyle.SetTextHeight(textHeight, RowType.DataRow)
        acTableStyle.SetTextHeight(textHeight, RowType.TitleRow)
        acTableStyle.SetTextHeight(textHeight, RowType.HeaderRow)
        Dim DistValue As Double = 1.0
        If DrawingUnit = HyDrawCAD2022_Utility.Settings.EnumDrawingLengthUnit.imperial Then
            DistValue = 0.04
        End If
        acTableStyle.SetMargin(CellMargins.Top, DistValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Bottom, DistValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Left, DistValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Right, DistValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Top, DistValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Bottom, DistValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Left, DistValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Right, DistValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Top, DistValue, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Bottom, DistValue, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Left, DistValue, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Right, DistValue, "_HEADER")


    End Sub
#End Region

#Region "Create OR Delete Table"
    ''' <summary>
    ''' Builds the parts list from the checked options and shows it in the grid on the second page.
    ''' The first page stays active if no format is chosen or the list comes back empty.
    ''' </summary>
    Private Sub ButtNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtNext.Click

        If cmbFormats.Text = String.Empty Then
            MsgBox(resManager.GetString("SelectAPartsListFormat"), , Me.Text)
            Exit Sub
        End If
        isQuantityIncluded = False
        PanelBottom.Enabled = False
        ButtNext.Enabled = False
        ButtTopCancel.Enabled = False
        ' Remembers the hose check state in the user settings.
        My.Settings.HoseChecked = ChkHoses.CheckState
        ' Pumps pending window messages so the disabled controls repaint before the slower list
        ' creation starts.
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        Dim partsSelectionType As SelectionType
        ' The Include* fields take their values from the check boxes here, before CreatePartsList
        ' is called.
        If chkComponents.Checked = True Then
            IncludeComponents = True
        Else
            IncludeComponents = False
        End If
        If chkCompAccessories.Checked = True Then
            IncludeCompAccessories = True
        Else
            IncludeCompAccessories = False
        End If
        If chkSystemAccessories.Checked = True Then
            IncludeSystemAccessories = True
        Else
            IncludeSystemAccessories = False
        End If
        If ChkSubsystem.Checked = True Then
            IncludeChildComponents = True
        Else
            IncludeChildComponents = False
        End If

        Dim isPartlistEmpty As Boolean = False
        CreatePartsList(partsSelectionType, ChkGroupIdentical.Checked, isPartlistEmpty)

        ' When the call reports an empty list, the first-page controls are re-enabled and the form
        ' stays where it is.
        If isPartlistEmpty = True Then
            ButtNext.Enabled = True
            ButtTopCancel.Enabled = True
            lblStatus.Visible = False
            PanelBottom.Enabled = True
            Exit Sub
        End If
        ' A list with no rows shows a message and returns the user to the first page, which
        ' guarantees at least one row for the Rows(0) accesses further down.
        If (partsListTable.Rows.Count = 0) Then
            MsgBox(resManager.GetString("NoComponentsOrAccessoriesInTheSpecifiedSelection") & Environment.NewLine &
                   resManager.GetString("OrSelectedComponentsAreSetNotToIncludeInPartList"), , Me.Text)
            ButtNext.Enabled = True
            ButtTopCancel.Enabled = True
            lblStatus.Visible = False
            PanelBottom.Enabled = True
            Exit Sub
        End If

        Dim oComponentData As New ComponentData
        ' Columns are cleared here, so every column index in the loop below is new and takes the
        ' Add branch.
        DataGridPartsList.Columns.Clear()

        Dim oSettings As New HyDrawCAD2022_Utility.Settings
        oSettings = HyDrawCAD2022_Utility.CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)

        Dim _UnitCategoryID As Integer
        Dim objUnit As New HyDrawCAD2022_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
        Dim objUnitCategories As HyDrawCAD2022_Utility.HyDrawUnits.Units = objUnit.Categories

        Dim UnitName As String
        Dim Unit As String
        ' For each list column, this looks up the display unit, creates the grid column, copies
        ' alignment from the format, and applies the unit and upper-case options.
        For i As Integer = 0 To partsListTable.Columns.Count - 1
            Unit = String.Empty
            UnitName = String.Empty
            ' Design properties and ordinary properties keep their unit category in separate
            ' lookups.
            If Not oComponentData.IsDesignProperty(partsListTable.Columns(i).ColumnName) Then
                _UnitCategoryID = oComponentData.GetPropertyUnitCategoryID(partsListTable.Columns(i).ColumnName)
            Else
                _UnitCategoryID = oComponentData.GetDesignPropertyUnitCategoryID(partsListTable.Columns(i).ColumnName)
            End If
            ' A category ID of zero or less, or one that is not defined, leaves the column without
            ' a unit.
            If _UnitCategoryID > 0 Then
                If objUnit.Categories.UnitCategoryExistByID(_UnitCategoryID) = True Then
                    ' The primary unit comes from the document settings: the imperial unit for
                    ' imperial drawings, otherwise the metric unit.
                    If oSettings.DrawingUnit = HyDrawCAD2022_Utility.Settings.EnumUnitType.Imperial Then
                        UnitName = objUnitCategories.UnitCategory(_UnitCategoryID).PrimaryUnitImperial
                    Else
                        UnitName = objUnitCategories.UnitCategory(_UnitCategoryID).PrimaryUnitMetric
                    End If
                End If
            End If
            If Not UnitName = String.Empty Then
                Unit = objUnitCategories.UnitCategory(_UnitCategoryID).UnitByInternalName(UnitName).DisplayName
            End If

            If DataGridPartsList.Columns.Count < i + 1 Then
                DataGridPartsList.Columns.Add(partsListTable.Columns(i).ColumnName, partsListTable.Columns(i).Caption)
            Else
                DataGridPartsList.Columns(i).HeaderText = partsListTable.Columns(i).Caption
            End If

            For Each colument As Columns In CurrentFormat.Columns
                If colument.InternalName = DataGridPartsList.Columns(i).Name Then
                    ' Alignment codes: 0 gives left, 1 gives center, and any other value gives
                    ' right. Both the cells and the header follow the code.
                    If colument.IntColAlignment = 0.0 Then
                        DataGridPartsList.Columns(i).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        DataGridPartsList.Columns(i).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                    ElseIf colument.IntColAlignment = 1.0 Then
                        DataGridPartsList.Columns(i).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                        DataGridPartsList.Columns(i).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Else
                        DataGridPartsList.Columns(i).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        DataGridPartsList.Columns(i).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    End If
                End If
            Next
            ' With HeaderUnit set, the unit goes into the header, for example "Pressure(bar)", and
            ' Tag is set to "1". Otherwise the unit is kept in Tag and appended later to each
            ' non-empty cell value.
            If Not Unit = String.Empty Then
                If CurrentFormat.HeaderUnit Then
                    If Not Unit = String.Empty Then
                        DataGridPartsList.Columns(i).HeaderText = DataGridPartsList.Columns(i).HeaderText & "(" & Unit.Trim() & ")"
                        DataGridPartsList.Columns(i).Tag = "1"
                    End If
                Else
                    DataGridPartsList.Columns(i).Tag = Unit.Trim()
                End If

            End If

            If CurrentFormat.UpperCase Then
                DataGridPartsList.Columns(i).HeaderText = DataGridPartsList.Columns(i).HeaderText.ToUpperInvariant()
            End If

            ' Sorting by clicking a header is turned off; row order comes only from the format's
            ' Ascending flag below.
            DataGridPartsList.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        oComponentData.Dispose()
        oComponentData = Nothing

        objUnit = Nothing
        objUnitCategories = Nothing
        DataGridPartsList.Rows.Clear()
        ' Copies each non-empty value into the grid, upper-cased when the format asks for it.
        For i As Integer = 0 To partsListTable.Rows.Count - 1
            DataGridPartsList.Rows.Add()

            For j As Integer = 0 To partsListTable.Columns.Count - 1
                If Not partsListTable.Rows(i)(j).ToString() = String.Empty Then

                    If CurrentFormat.UpperCase Then
                        ' A unit held in Tag is appended after the value. For example, "12" with
                        ' Tag "mm" becomes "12 (mm)", or "12 (MM)" under UpperCase.
                        If Not CurrentFormat.HeaderUnit And (DataGridPartsList.Columns(j).Tag <> Nothing Or DataGridPartsList.Columns(j).Tag <> String.Empty) Then
                            DataGridPartsList.Rows(i).Cells(j).Value = partsListTable.Rows(i)(j).ToString().ToUpperInvariant() & " (" & DataGridPartsList.Columns(j).Tag.ToString().ToUpperInvariant() & ")"
                        Else
                            DataGridPartsList.Rows(i).Cells(j).Value = partsListTable.Rows(i)(j).ToString().ToUpperInvariant()
                        End If
                    Else
                        If Not CurrentFormat.HeaderUnit And (DataGridPartsList.Columns(j).Tag <> Nothing Or DataGridPartsList.Columns(j).Tag <> String.Empty) Then
                            DataGridPartsList.Rows(i).Cells(j).Value = partsListTable.Rows(i)(j).ToString() & " (" & DataGridPartsList.Columns(j).Tag & ")"
                        Else
                            DataGridPartsList.Rows(i).Cells(j).Value = partsListTable.Rows(i)(j).ToString()
                        End If
                    End If
                Else
                    ' An empty AssemblyID is stored as an empty string. Other empty values stay
                    ' Nothing. CheckReadOnlyProperty treats both as editable.
                    If partsListTable.Columns(j).ColumnName.ToUpperInvariant = "AssemblyID".ToUpperInvariant Then
                        DataGridPartsList.Rows(i).Cells(j).Value = String.Empty
                    End If
                End If
            Next
        Next
        If DataGridPartsList.RowCount > 0 Then
            ButtExporttoExcel.Enabled = True
            ButtInsert.Enabled = True
        End If
        DataGridPartsList.AllowUserToResizeColumns = True

        ' The last three columns are hidden. This needs at least three columns, and
        ' SetAllignmentForCell skips these same columns.
        DataGridPartsList.Columns(DataGridPartsList.Columns.Count - 1).Visible = False
        DataGridPartsList.Columns(DataGridPartsList.Columns.Count - 2).Visible = False
        DataGridPartsList.Columns(DataGridPartsList.Columns.Count - 3).Visible = False

        ' Row 0 is deselected before sorting and selected again afterward, so the selection ends
        ' on the first row of the sorted order.
        DataGridPartsList.Rows(0).Selected = False

        If CurrentFormat.Ascending Then
            SortRowsItemIDAscending()
        Else
            SortRowsItemIDDescending()
        End If
        ' Runs after sorting so that it works on the final row order.
        CheckReadOnlyProperty()

        DataGridPartsList.Rows(0).Selected = True
        PanelBottom.Visible = True
        PanelTop.Visible = False
        PanelTop.Dock = DockStyle.None
        PanelBottom.Enabled = True
        ' Switches the form to the resizable grid page, with the width scaled for screen DPI.
        Me.MinimumSize = New Size(CUtility.ChangeDimValueAccordingToDPI(580, Me), PanelBottom.Height + CUtility.ChangeDimValueAccordingToDPI(30, Me))
        Me.FormBorderStyle = FormBorderStyle.Sizable
        Me.Width = CUtility.ChangeDimValueAccordingToDPI(580, Me)
        Me.Height = PanelBottom.Height + CUtility.ChangeDimValueAccordingToDPI(30, Me)

        BtnUpdate.Enabled = False
        PanelBottom.Dock = DockStyle.Fill

        ' Enter now inserts the table, and Esc closes the form.
        Me.AcceptButton = ButtInsert
        Me.CancelButton = butCancel

        DataGridPartsList.AllowUserToResizeColumns = True
        DataGridPartsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        DataGridPartsList.AutoResizeColumns()
    End Sub

    ''' <summary>
    ''' Locks every cell that already has text. Empty or Nothing cells stay editable, and the
    ''' message label appears as soon as one such cell is found.
    ''' </summary>
    Private Sub CheckReadOnlyProperty()
        For i As Integer = 0 To DataGridPartsList.Rows.Count - 1

            For j As Integer = 0 To DataGridPartsList.Columns.Count - 1
                If Not DataGridPartsList.Rows(i).Cells(j).Value Is Nothing Then
                    If DataGridPartsList.Rows(i).Cells(j).Value.ToString() <> String.Empty Then
                        DataGridPartsList.Rows(i).Cells(j).ReadOnly = True
                    Else
                        LblMsg.Visible = True
                        DataGridPartsList.Rows(i).Cells(j).ReadOnly = False
                    End If
                Else
                    LblMsg.Visible = True
                    DataGridPartsList.Rows(i).Cells(j).ReadOnly = False
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' The form is hidden while the user works in the drawing. The loop ends only when
    ''' DrawPartsList brings noOfRowsCreated up to the grid's row count or sets cancel; otherwise it
    ''' calls DrawPartsList again.
    ''' </summary>
    Private Sub ButtInsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtInsert.Click
        Me.Visible = False
        noOfRowsCreated = 0
        Dim cancel As Boolean = False
        Do While (noOfRowsCreated < (DataGridPartsList.RowCount) And cancel = False)
            DrawPartsList(cancel)
        Loop
        Me.Close()
    End Sub
    ''' <summary>
    ''' Returns to the first page: it restores that page's fixed size, re-enables its buttons and
    ''' sets the Enter and Esc buttons back to Next and Cancel.
    ''' </summary>
    Private Sub ButtBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtBack.Click

        PanelBottom.Visible = False
        PanelBottom.Dock = DockStyle.None
        PanelTop.Visible = True
        LblMsg.Visible = False
        BtnUpdate.Enabled = False
        Me.MinimumSize = New Size(PanelTop.Width + CUtility.ChangeDimValueAccordingToDPI(5, Me), PanelTop.Height + CUtility.ChangeDimValueAccordingToDPI(30, Me))
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Width = PanelTop.Width + CUtility.ChangeDimValueAccordingToDPI(15, Me)
        Me.Height = PanelTop.Height + CUtility.ChangeDimValueAccordingToDPI(30, Me)
        PanelTop.Dock = DockStyle.Top
        ButtNext.Enabled = True
        ButtTopCancel.Enabled = True
        lblStatus.Visible = False

        Me.AcceptButton = ButtNext
        Me.CancelButton = ButtTopCancel

    End Sub

    Private Sub butCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butCancel.Click
        Me.Close()
    End Sub
#End Region

    ''' <summary>
    ''' On disposal, this runs RemoveXDataFromChildEntites, starts a fresh empty ChildEntites
    ''' collection and clears the shared instance so it no longer refers to this form.
    ''' </summary>
    Private Sub FPartsList_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        RemoveXDataFromChildEntites()
        ChildEntites = New ObjectIdCollection
        myInstance = Nothing
        GC.WaitForPendingFinalizers()
        GC.Collect()
        selectedColumns = Nothing

        oSymbolProperty = Nothing
    End Sub
End Class
