Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2022_Utility

Imports VestLocalization
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_DataInterface

Imports System.Runtime.InteropServices

Partial Public Class FPartsList
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Assigns an empty ResultBuffer as the XData of every entity in ChildEntites, all inside one
    ''' transaction, so either every entity is changed or, on an AutoCAD exception, none is.
    ''' </summary>
    Private Sub RemoveXDataFromChildEntites()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

        Dim DLock As DocumentLock
        ' Writing to the database from a form needs an explicit document lock; it is released in
        ' Finally together with the transaction.
        DLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Try
            For Each id In ChildEntites
                Dim acEnt As Entity = acTrans.GetObject(id, OpenMode.ForRead)
                Dim rb As New ResultBuffer
                ' Entities are opened for read and only then upgraded, so the write open happens
                ' per entity just before the change.
                acEnt.UpgradeOpen()
                acEnt.XData = rb
            Next
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Aborting rolls back changes already made to earlier entities in the loop. Other
            ' exception types are not caught here, but Finally still runs.
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            DLock.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Sets up the dialog. It shows only the top panel, sizes the form around it, restores the hose
    ''' option, and reads the drawing settings that decide text height, unit, naming style and
    ''' whether grouping is allowed.
    ''' </summary>
    Private Sub FPartsList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PanelTop.Visible = True
        PanelBottom.Visible = False
        PanelBottom.Dock = DockStyle.None
        ' Margins go through ChangeDimValueAccordingToDPI so the gap around the panel scales with
        ' screen DPI instead of staying at a fixed pixel count.
        Me.MinimumSize = New System.Drawing.Size(PanelTop.Width + CUtility.ChangeDimValueAccordingToDPI(5, Me),
                                                PanelTop.Height + CUtility.ChangeDimValueAccordingToDPI(30, Me))
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Dim g As Graphics
        g = Me.CreateGraphics()
        g.Dispose()
        Me.Width = PanelTop.Width + CUtility.ChangeDimValueAccordingToDPI(15, Me)
        Me.Height = PanelTop.Height + CUtility.ChangeDimValueAccordingToDPI(30, Me)


        PanelTop.Dock = DockStyle.Top

        RadActivePage.Checked = True
        ' The hose choice persists between sessions through the user setting HoseChecked.
        If My.Settings.HoseChecked = True Then
            ChkHoses.Checked = True
        Else
            ChkHoses.Checked = False
        End If

        oSymbolProperty = New SymbolProperty(Application.DocumentManager.MdiActiveDocument)

        Dim myset As New Settings
        myset = CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)

        ' The unit setting picks both the list text size and the length unit. Any value other than
        ' Imperial is treated as metric.
        If myset.DrawingUnit = Settings.EnumUnitType.Imperial Then
            textHeight = myset.ListTextSizeIN
            DrawingUnit = Settings.EnumDrawingLengthUnit.Imperial
        Else
            textHeight = myset.ListTextSizeMM
            DrawingUnit = Settings.EnumDrawingLengthUnit.Metric
        End If
        numberingOptions = myset.NamingStyle
        LoadPartslistFormats()

        ToolTip1.SetToolTip(ButtDelete, resManager.GetString("Delete"))
        ToolTip1.SetToolTip(ButtUp, resManager.GetString("MoveUp"))
        ToolTip1.SetToolTip(ButtDown, resManager.GetString("MoveDown"))

        ' Grouping identical items is switched off and locked when the naming style is ContinuousE
        ' or grouping is disabled in the settings; unchecking first ensures a previously checked
        ' state cannot survive.
        If myset.NamingStyle = Settings.EnumNamingStyle.ContinuousE Or myset.CompGroupIdenticalItems = False Then
            ChkGroupIdentical.CheckState = CheckState.Unchecked
            ChkGroupIdentical.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Deletes only the first selected row, after a Yes/No confirmation. Once the grid is empty,
    ''' the delete, export and insert buttons are disabled because they have nothing to act on.
    ''' </summary>
    Private Sub ButtDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtDelete.Click
        If DataGridPartsList.SelectedRows.Count = 0 Then Exit Sub

        If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedItem"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical,
                  Text) = MsgBoxResult.Yes Then
            DataGridPartsList.Rows.RemoveAt(DataGridPartsList.SelectedRows(0).Index)

        End If
        If DataGridPartsList.RowCount = 0 Then
            ButtDelete.Enabled = False
            ButtExporttoExcel.Enabled = False
            ButtInsert.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected row one place up by swapping cell values with the row above, column by
    ''' column, instead of moving the row object. If nothing is selected, the current row is
    ''' selected first.
    ''' </summary>
    Private Sub ButtUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtUp.Click
        If DataGridPartsList.SelectedRows.Count = 0 Then
            DataGridPartsList.CurrentRow.Selected = True
        End If

        Dim i As Integer
        i = DataGridPartsList.SelectedRows(0).Index

        If i > 0 Then
            Dim t As String
            For j As Integer = 0 To DataGridPartsList.Columns.Count - 1
                t = DataGridPartsList.Rows(i).Cells(j).Value
                DataGridPartsList.Rows(i).Cells(j).Value = DataGridPartsList.Rows(i - 1).Cells(j).Value
                DataGridPartsList.Rows(i - 1).Cells(j).Value = t
            Next
            ' The selection follows the moved values, so repeated clicks keep moving the same
            ' item; the resulting SelectionChanged updates the Up and Down buttons.
            DataGridPartsList.Rows(i).Selected = False

            DataGridPartsList.Rows(i - 1).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Mirror of ButtUp_Click: swaps values with the row below unless the selected row is already
    ''' the last one.
    ''' </summary>
    Private Sub ButtDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtDown.Click
        If DataGridPartsList.SelectedRows.Count = 0 Then Exit Sub

        Dim i As Integer
        i = DataGridPartsList.SelectedRows(0).Index
        If i < DataGridPartsList.Rows.Count - 1 Then

            Dim t As String
            For j As Integer = 0 To DataGridPartsList.Columns.Count - 1
                t = DataGridPartsList.Rows(i).Cells(j).Value
                DataGridPartsList.Rows(i).Cells(j).Value = DataGridPartsList.Rows(i + 1).Cells(j).Value
                DataGridPartsList.Rows(i + 1).Cells(j).Value = t
            Next

            DataGridPartsList.Rows(i).Selected = False

            DataGridPartsList.Rows(i + 1).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Turns a 1-based column number into an Excel column letter using base-26 division. Examples:
    ''' 5 gives "E"; 26 gives 1 remainder 0, so "Z"; 27 gives 1 remainder 1, so "AA"; 52 gives 2
    ''' remainder 0, so "AZ". Numbers below 1 give an empty string.
    ''' </summary>
    Function ColumnNameFromIndex(vNumber) As String
        If vNumber < 1 Then
            Return String.Empty
        End If

        Dim nBase26 As Integer
        Dim nRemainder As Integer
        Dim sName As String = String.Empty

        nBase26 = Math.DivRem(vNumber, 26, nRemainder)

        If nBase26 > 0 Then
            ' A zero remainder means the last letter is Z, so the leading letter drops back by
            ' one. For 52 the leading letter becomes Chr(64 + 1) = "A", not "B".
            If nRemainder = 0 Then
                If nBase26 > 1 Then
                    sName = Chr(64 + nBase26 - 1) & "Z"
                Else
                    sName = "Z"
                End If
            Else
                sName = Chr(64 + nBase26) & Chr(64 + nRemainder)
            End If
        Else
            sName = Chr(64 + vNumber)
        End If

        ColumnNameFromIndex = sName
    End Function

    ''' <summary>
    ''' Builds a hidden Excel workbook from the grid, laid out by CurrentFormat, then asks for a
    ''' file name and saves it. Excel is quit afterwards whether or not the user saved.
    ''' </summary>
    Public Sub ExporttoExcelFile(ByVal dgv As DataGridView)

        Dim myset As Settings = CUtility.ReadData(Nothing)

        Dim sFileName As String
        sFileName = CurrentFormat.TemplatePath
        Dim iRowsetting As Integer = 1
        Dim iColSetting As Integer = 1

        If CurrentFormat.StartRow <> String.Empty Then
            If Not Char.IsDigit(CurrentFormat.StartRow) Then
                MsgBox(resManager.GetString("RowNumberCanOnlyBeNumeric"), MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            End If
            iRowsetting = CInt(CurrentFormat.StartRow)
        End If

        If CurrentFormat.StartColumn <> String.Empty Then
            If Char.IsDigit(CurrentFormat.StartColumn) Then
                ' A letter column is converted from its character code, so "c" becomes "C", 67 −
                ' 64 = 3, which is the third column.
                iColSetting = CurrentFormat.StartColumn
            Else
                iColSetting = AscW(CurrentFormat.StartColumn.ToUpper) - 64
            End If
        End If
        myset = Nothing

        Dim ExcelApp

        Try
            ' Fails when Excel cannot be started; the user sees the error and nothing is exported.
            ExcelApp = New Microsoft.Office.Interop.Excel.Application
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End Try

        ExcelApp.Visible = False
        Try
            ' With alerts off, Excel does not prompt, for example before overwriting an existing
            ' file in SaveAs. A failure to set this is ignored so the export can continue.
            ExcelApp.DisplayAlerts = False
        Catch ex As System.Exception
        End Try

        ' An empty template path gives a blank workbook. An existing template file gives a new
        ' workbook based on it, leaving the template itself unchanged. A missing template falls
        ' back to a blank workbook.
        If sFileName Is String.Empty Then
            ExcelApp.Workbooks.Add()
        ElseIf System.IO.File.Exists(sFileName) Then
            ExcelApp.Workbooks.Add(sFileName)
        Else
            If ExcelApp.ActiveWorkbook Is Nothing Then
                ExcelApp.Workbooks.Add()
            End If
        End If

        If ExcelApp.ActiveWorkbook.Sheets.Count = 0 Then
            ExcelApp.ActiveWorkbook.Sheets.Add()
        End If

        Dim oWbook As Microsoft.Office.Interop.Excel.Workbook
        ' Everything is written to the first sheet of the active workbook.
        Dim oWsheet As Microsoft.Office.Interop.Excel.Worksheet = ExcelApp.ActiveWorkbook.Sheets(1)
        Dim oCells As Microsoft.Office.Interop.Excel.Range = oWsheet.Cells

        Dim iRow As Integer
        Dim iColHead, iCol As Integer
        Dim cData As New ComponentData
        Dim sDecimalSep As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

        ' iColHead holds the sheet row of the heading. Example with start row 3 and 5 grid rows:
        ' "Above" puts the heading on row 3 and data on rows 4–8. "Below" puts data on rows 3–7
        ' and the heading on row 8. "NoHeader" puts data on rows 3–7 with no heading.
        Dim iFromRowAddData As Integer = iRowsetting
        Dim bShowHeader As Boolean = True
        If CurrentFormat.Heading = "Above" Then
            iColHead = iRowsetting
            iFromRowAddData = iRowsetting + 1
        ElseIf CurrentFormat.Heading = "Below" Then
            iColHead = iRowsetting + DataGridPartsList.Rows.Count
            iFromRowAddData = iRowsetting
        ElseIf CurrentFormat.Heading = "NoHeader" Then
            bShowHeader = False
        End If

        ' The last three grid columns are not exported, in this loop or in the data loop.
        For iCol = 0 To DataGridPartsList.Columns.Count - 4
            If bShowHeader = True Then
                oCells(iColHead, iColSetting + iCol) = DataGridPartsList.Columns(iCol).HeaderText
                oCells(iColHead, iColSetting + iCol).Font.FontStyle = "Bold"
                oCells(iColHead, iColSetting + iCol).Font.Size = 10
            End If
            Dim columncolumn_Letter As String = ColumnNameFromIndex(iColSetting + iCol)
            ' The range covers RowCount + 1 rows from the start row, which takes in the heading
            ' row and all data rows for both heading placements. Example: column D, start row 3, 5
            ' rows gives "D3:D8".
            Dim columnRange = columncolumn_Letter & iRowsetting & ":" & columncolumn_Letter & iRowsetting + DataGridPartsList.RowCount
            ' Quantity gets whole numbers. Other numeric properties get two decimals using the
            ' current culture's separator. Currency properties use the local format string.
            ' Everything else is text ("@"), so Excel keeps values such as leading zeros as typed.
            If DataGridPartsList.Columns(iCol).Name.ToUpperInvariant = "QUANTITY" Then
                oWsheet.Range(columnRange).NumberFormat = "0"
            ElseIf cData.IsNumericProperty(DataGridPartsList.Columns(iCol).Name) Then
                oWsheet.Range(columnRange).NumberFormat = "0" & sDecimalSep & "00"
            ElseIf cData.IsPropertyCurencyType(DataGridPartsList.Columns(iCol).Name) Then
                oWsheet.Range(columnRange).NumberFormatLocal = "##0" & sDecimalSep & "00"
            Else
                oWsheet.Range(columnRange).NumberFormat = "@"
            End If
        Next
        cData.Dispose()
        cData = Nothing

        For iRow = 0 To DataGridPartsList.Rows.Count - 1
            For iCol = 0 To DataGridPartsList.Columns.Count - 4
                ' Empty grid cells are skipped and leave the sheet cell blank. Every value is
                ' written as its string, and the column's NumberFormat then governs how Excel
                ' displays it.
                If DataGridPartsList.Rows(iRow).Cells(iCol).Value IsNot Nothing Then
                    oCells(iFromRowAddData + iRow, iColSetting + iCol) = DataGridPartsList.Rows(iRow).Cells(iCol).Value.ToString
                End If

                oCells.Columns(iColSetting + iCol).AutoFit()
            Next
        Next

        SaveFileDialog1.DefaultExt = ".xls;.xlsx;.xlsm"
        SaveFileDialog1.FileName = resManager.GetString("PartsList")
        SaveFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
        SaveFileDialog1.Title = resManager.GetString("SavePartsList")
        SaveFileDialog1.AddExtension = True
        SaveFileDialog1.Filter = "Excel Workbook (.xlsx)|*.xlsx|Excel 97-2003 Workbook (.xls)|*.xls|" &
                                 "Excel Macro Enabled Workbook (*.xlsm)|*.xlsm"

        Try
            If SaveFileDialog1.ShowDialog(Me) = DialogResult.OK Then

                Dim ext = IO.Path.GetExtension(SaveFileDialog1.FileName).ToLowerInvariant()
                Dim xlFormat As Long


                ' These are Excel's XlFileFormat codes: 56 for the 97–2003 .xls format, 51 for
                ' .xlsx and 52 for macro-enabled .xlsm. An unknown extension falls back to the
                ' .xls format.
                Select Case (ext)
                    Case ".xls"
                        xlFormat = 56
                    Case ".xlsx"
                        xlFormat = 51
                    Case ".xlsm"
                        xlFormat = 52
                    Case Else
                        xlFormat = 56
                End Select
                oWsheet.SaveAs(SaveFileDialog1.FileName, xlFormat)
            End If
        Catch ex As System.Exception
            ' A save failure keeps the dialog open and suggests the target file may be locked by
            ' another program.
            MsgBox(ex.Message + System.Environment.NewLine + resManager.GetString("ItMayBeOpenInAnotherApplication"),
                   MsgBoxStyle.OkOnly, Me.Text)
        End Try

        ' After Quit, the COM references are dropped and a collection is forced so that their
        ' wrappers are released and the Excel process can end.
        ExcelApp.Quit()
        ExcelApp = Nothing
        oWbook = Nothing
        oWsheet = Nothing
        oCells = Nothing

        System.GC.Collect()

    End Sub

    ''' <summary>
    ''' Any exception escaping the export is reduced to one generic localized message.
    ''' </summary>
    Private Sub ButtExporttoExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtExporttoExcel.Click
        Try
            ExporttoExcelFile(DataGridPartsList)
        Catch
            MsgBox(resManager.GetString("ErrorOccurredWhileExportingPartsListToExcel"), MsgBoxStyle.OkOnly, Me.Text)
        End Try

    End Sub

    Private Sub ButtTopCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtTopCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enables Up only when the selected row is not the first, and Down only when it is not the
    ''' last. Delete is enabled whenever a row is selected, which undoes the disabling done after
    ''' the grid became empty.
    ''' </summary>
    Private Sub DataGridPartsList_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles DataGridPartsList.SelectionChanged
        If DataGridPartsList.SelectedRows.Count = 0 Then Exit Sub
        If DataGridPartsList.SelectedRows(0).Index > 0 Then
            ButtUp.Enabled = True
        Else
            ButtUp.Enabled = False
        End If

        If DataGridPartsList.SelectedRows(0).Index < DataGridPartsList.RowCount - 1 Then
            ButtDown.Enabled = True
        Else
            ButtDown.Enabled = False
        End If
        ButtDelete.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns True when sorting the two strings with CustomComparator puts StringToComapre second.
    ''' Equal strings leave it first, so the result is False.
    ''' </summary>
    Function IsItemIDGreaterInPosition(ByVal StringToComapre As String, ByVal StringComapreWith As String) As Boolean
        Dim _IsItemIDGreaterInPosition As Boolean = False

        Dim myStringArray(1) As String
        myStringArray(0) = StringToComapre
        myStringArray(1) = StringComapreWith

        Array.Sort(myStringArray, New CustomComparator())

        If myStringArray(0) = StringToComapre Then
            _IsItemIDGreaterInPosition = False
        Else
            _IsItemIDGreaterInPosition = True
        End If

        Return _IsItemIDGreaterInPosition

    End Function

    ''' <summary>
    ''' Compares two item ids by splitting each into a text part and a number part with
    ''' SplitToTextAndNumberPart, then comparing text parts first and number parts second. This way
    ''' an id with number part "10" ranks after one with "9" when the text parts match, unlike a
    ''' plain string comparison.
    ''' </summary>
    Private Function IsGreaterInPosition(ByVal StringToComapre As String, ByVal StringComapreWith As String) As Boolean
        Dim _IsGreaterInPosition As Boolean
        Dim StrText As String = String.Empty, StringToComapreNumber As String = String.Empty
        Dim StrTextCompareWITH As String = String.Empty, StringComapreWithNumber As String = String.Empty

        SplitToTextAndNumberPart(StringToComapre, StrText, StringToComapreNumber)
        SplitToTextAndNumberPart(StringComapreWith, StrTextCompareWITH, StringComapreWithNumber)

        ' A leading "." on a number part is dropped so the rest can be read as a number.
        If StringToComapreNumber <> "" Then
            If StringToComapreNumber.Trim().Chars(0) = "."c Then
                StringToComapreNumber = StringToComapreNumber.Substring(1)
            End If
        End If

        If StringComapreWithNumber <> "" Then
            If StringComapreWithNumber.Trim().Chars(0) = "."c Then
                StringComapreWithNumber = StringComapreWithNumber.Substring(1)
            End If
        End If

        ' When both text parts are numeric they are compared as Doubles. On a tie, the number
        ' parts are compared by absolute value, so "-3" ranks above "2"; if either number part is
        ' not numeric, they are compared as upper-case strings.
        If IsNumeric(StrText) And IsNumeric(StrTextCompareWITH) Then
            If CDbl(StrText) > CDbl(StrTextCompareWITH) Then
                _IsGreaterInPosition = True
            ElseIf CDbl(StrText) < CDbl(StrTextCompareWITH) Then
                _IsGreaterInPosition = False
            ElseIf CDbl(StrText) = CDbl(StrTextCompareWITH) Then
                If IsNumeric(StringToComapreNumber) And IsNumeric(StringComapreWithNumber) Then
                    If Math.Abs(CDbl(StringToComapreNumber)) > Math.Abs(CDbl(StringComapreWithNumber)) Then
                        _IsGreaterInPosition = True
                    Else
                        _IsGreaterInPosition = False
                    End If
                Else
                    If UCase(StringToComapreNumber) > UCase(StringComapreWithNumber) Then
                        _IsGreaterInPosition = True
                    Else
                        _IsGreaterInPosition = False
                    End If
                End If
            End If
        ElseIf Not IsNumeric(StrText) And Not IsNumeric(StrTextCompareWITH) Then
            If UCase(StrText) > UCase(StrTextCompareWITH) Then
                _IsGreaterInPosition = True
            ElseIf UCase(StrText) < UCase(StrTextCompareWITH) Then
                _IsGreaterInPosition = False
            ElseIf UCase(StrText) = UCase(StrTextCompareWITH) Then
                If IsNumeric(StringToComapreNumber) And IsNumeric(StringComapreWithNumber) Then
                    If Math.Abs(CDbl(StringToComapreNumber)) > Math.Abs(CDbl(StringComapreWithNumber)) Then
                        _IsGreaterInPosition = True
                    ElseIf Math.Abs(CDbl(StringToComapreNumber)) < Math.Abs(CDbl(StringComapreWithNumber)) Then
                        _IsGreaterInPosition = False
                    Else
                        Dim arrStringToComapre As Char() = StringToComapre.ToCharArray()
                        Dim arrStringComapreWith As Char() = StringComapreWith.ToCharArray()
                        If arrStringToComapre.Length < 3 OrElse arrStringComapreWith.Length < 3 Then
                            _IsGreaterInPosition = UCase(StringToComapre) > UCase(StringComapreWith)
                        ElseIf IsNumeric(arrStringToComapre(2)) And IsNumeric(arrStringComapreWith(2)) Then
                            If Math.Abs(CDbl(arrStringToComapre(2).ToString())) > Math.Abs(CDbl(arrStringComapreWith(2).ToString())) Then
                                _IsGreaterInPosition = True
                            Else
                                _IsGreaterInPosition = False
                            End If
                        Else
                            If UCase(arrStringToComapre(2)) > UCase(arrStringComapreWith(2)) Then
                                _IsGreaterInPosition = True
                            Else
                                _IsGreaterInPosition = False
                            End If
                        End If

                    End If
                Else
                    If UCase(StringToComapreNumber) > UCase(StringComapreWithNumber) Then
                        _IsGreaterInPosition = True
                    Else
                        _IsGreaterInPosition = False
                    End If
                End If
            End If
        Else
            ' A numeric text part against a non-numeric one falls back to an upper-case comparison
            ' of the complete strings.
            If UCase(StringToComapre) > UCase(StringComapreWith) Then
                _IsGreaterInPosition = True
            Else
                _IsGreaterInPosition = False
            End If
        End If

        Return _IsGreaterInPosition
    End Function

End Class
