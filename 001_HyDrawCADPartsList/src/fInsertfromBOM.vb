Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_DataInterface
Imports HyDrawCAD_ObjectsManager
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Xml.Serialization
Imports System.IO
Imports VestLocalization
''' <summary>
''' Dialog that reads the first worksheet of an Excel parts list into LVBOM and inserts the library
''' symbol for each row's model code or part number. The Insert and Insert All buttons both go
''' through InsertSymbol, and Insert All also places later symbols automatically with
''' GetSybmolInsertionData and RelocateSybmol. Failures are written to the shared Log text and shown
''' by colouring the row red.
''' </summary>
Friend Class fInsertfromBOM
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Shared, so SetResourceManager must be called before the first New; the constructor already
    ''' uses it to localise the controls and the caption.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub
    ''' <summary>
    ''' Acts as a single-instance gate. It returns a new form only when none is alive and returns
    ''' Nothing while one exists. The Disposed handler clears myInstance, so callers must check for
    ''' Nothing before showing the form.
    ''' </summary>
    Shared Function GetInstance() As fInsertfromBOM
        If myInstance Is Nothing Then
            myInstance = New fInsertfromBOM
            Return myInstance
        End If

        ' A second request while the form is open ends up here, so only one dialog exists at a
        ' time.
        Return Nothing
    End Function

    ' === Class member variables ===

    Private selectedFileName As String
    ''' <summary>
    ''' Running count of used columns for the current file. ReadExcelFile resets it to 0, and
    ''' ConvertArraytoStringArray adds to it on every row it converts, capping it at the row length.
    ''' </summary>
    Private usedColumnNumber As Integer
    ''' <summary>
    ''' Localised caption used by InsertSymbol's error box and the text-box validation messages, set
    ''' in New.
    ''' </summary>
    Private DIALOGBOXCAPTION As String
    ''' <summary>
    ''' The live instance handed out by GetInstance, cleared again in the Disposed handler.
    ''' </summary>
    Private Shared myInstance As fInsertfromBOM

    ''' <summary>
    ''' Parts-list format settings deserialized by LoadPartslistFormats; Load reads the default
    ''' format's start row and column from it.
    ''' </summary>
    Private oPartsList As ListSettings
    ''' <summary>
    ''' 1-based column of the quantity header found by ReadExcelFile; 0 means no quantity column, so
    ''' each row inserts one symbol.
    ''' </summary>
    Private QTYColumnNo As Integer = 0
    ''' <summary>
    ''' Chooses model-code or part-number lookup. Load sets it from the search-criteria file before
    ''' any file is read, because the header search in ReadExcelFile and the lookup in InsertSymbol
    ''' both depend on it.
    ''' </summary>
    Private IsSearchByModelCode As Boolean = True

    Private Sub ButtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lets the user pick a workbook, then loads it into the list and enables Insert All once at
    ''' least one row was read.
    ''' </summary>
    Private Sub ButtBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtBrowse.Click
        Dim FileName As String

        FileDialog.Filter = "Excel File (*.xls;*.xlsx;*.xlsm)|*.xls;*.xlsx;*.xlsm"
        FileDialog.Title = resManager.GetString("SelectPartsListExcelFile")
        FileDialog.FileName = String.Empty

        ' A cancelled dialog leaves the previous file and list as they were, but the button state
        ' and column sizing below still run.
        If FileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            FileName = FileDialog.FileName
            If FileName <> String.Empty Then
                selectedFileName = FileDialog.FileName
                txtFileName.Text = selectedFileName
                ReadExcelFile()
            End If
        End If

        If LVBOM.Items.Count > 0 Then ButtInsertAll.Enabled = True
        LVBOM.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)

    End Sub

    ''' <summary>
    ''' Loads the worksheet into LVBOM. Row StartRow supplies the column headers and is also scanned
    ''' for the model code (or part number) and quantity columns. The following rows (or StartRow
    ''' itself and the rows after it when ChkHeader is off) become list items. Excel is always
    ''' closed in Finally.
    ''' </summary>
    Private Sub ReadExcelFile()
        Dim objApp As Object = Nothing
        Dim objWb As Object = Nothing
        Dim objWs As Object = Nothing
        Dim StartRow As Integer
        Dim rowIndex As Integer
        Dim columnIndex As Integer
        Dim objRange As Excel.Range
        Dim objDataRange As Excel.Range
        Dim Rowdata() As String
        Dim oArray As System.Array
        Dim ModelCodeColumn As Integer = -1

        LVBOM.View = View.Details
        LVBOM.Items.Clear()

        Try
            Try
                ' Excel is started late-bound through COM; if it can't be created, the user is
                ' told and nothing is loaded.
                objApp = CreateObject("Excel.Application")
            Catch ex As Exception
                MsgBox(resManager.GetString("CouldNotOpenExcel") & Environment.NewLine & ex.Message, MsgBoxStyle.Critical, Me.Text)
                Exit Sub
            End Try
            objWb = objApp.Workbooks.Open(selectedFileName.Trim)
            ' Only the first worksheet of the workbook is read.
            objWs = objWb.Worksheets.Item(1)

            objRange = objWs.UsedRange
            LVBOM.Items.Clear()
            LVBOM.Columns.Clear()

            ' Reset per file so the column count built up by ConvertArraytoStringArray starts
            ' fresh.
            usedColumnNumber = 0
            QTYColumnNo = 0
            ' The text box holds the header row, or the first data row when ChkHeader is off; it
            ' is converted implicitly to Integer and defaults to 1 when empty.
            If TxtStartingRowNo.Text <> "" Then
                StartRow = TxtStartingRowNo.Text
            Else
                StartRow = 1
            End If
            ' Takes row StartRow within the used range's rows; the cells' Value comes back as a
            ' 1-based two-dimensional array of one row.
            objDataRange = objRange.EntireRow(StartRow)
            oArray = objDataRange.Cells.Value
            Rowdata = ConvertArraytoStringArray(oArray, StartRow)
            If Rowdata IsNot Nothing Then
                For columnIndex = 0 To Rowdata.Length - 1
                    If Rowdata(columnIndex) IsNot Nothing Then
                        If Rowdata(columnIndex) <> String.Empty Then
                            Dim HeadCol As New ColumnHeader
                            HeadCol.Name = Rowdata(columnIndex)
                            HeadCol.Text = Rowdata(columnIndex)
                            LVBOM.Columns.Add(HeadCol)

                            ' Part list MUST have a part number column in order to Search automatically.
                            ' This code searches a column with name "Part Number" and PartNumber, Part Number 
                            If IsSearchByModelCode = False Then
                                ' The match ignores case, so "Part Number", "PARTNUMBER" and the
                                ' localised part-number label all select this column; if several
                                ' headers match, the last one wins.
                                If Rowdata(columnIndex).ToUpperInvariant = "PART NUMBER" Or _
                                    Rowdata(columnIndex).ToUpperInvariant = "PARTNUMBER" Or _
                                    Rowdata(columnIndex).ToUpperInvariant = resManager.GetString("PartNumber").ToUpperInvariant Then
                                    ModelCodeColumn = columnIndex
                                End If
                            Else
                                If Rowdata(columnIndex).ToUpperInvariant = "MODEL CODE" Or _
                                    Rowdata(columnIndex).ToUpperInvariant = "MODELCODE" Or _
                                    Rowdata(columnIndex).ToUpperInvariant = resManager.GetString("ModelCode").ToUpperInvariant Then
                                    ModelCodeColumn = columnIndex
                                End If
                            End If

                            ' The quantity column is stored 1-based, e.g. a "Qty" header in the
                            ' fourth column (index 3) gives QTYColumnNo = 4.
                            If Rowdata(columnIndex).ToUpperInvariant = "QTY" Or _
                                Rowdata(columnIndex).ToUpperInvariant = resManager.GetString("Quantity").ToUpperInvariant Or _
                                Rowdata(columnIndex).ToUpperInvariant = "Quantity".ToUpperInvariant Then
                                QTYColumnNo = columnIndex + 1
                            End If
                        End If
                    End If
                Next
                LVBOM.View = View.Details
            End If

            If ModelCodeColumn <> -1 Then
                ' Keeps the user's notation: when the box starts with a digit the column is
                ' written as a number, otherwise as a letter. Example: a header in the third
                ' column (index 2) gives "3" or Chr(2 + 1 + 64) = "C".
                If Char.IsDigit(TxtModelCode.Text) Then
                    TxtModelCode.Text = ModelCodeColumn + 1
                Else
                    TxtModelCode.Text = Chr(ModelCodeColumn + 1 + 64)
                End If
            End If

            If ChkHeader.Checked = True Then
                ' With headers, data starts on the row after StartRow; rows whose converted array
                ' is Nothing are skipped.
                For rowIndex = StartRow + 1 To objRange.Rows.Count
                    objDataRange = objRange.EntireRow(rowIndex)
                    oArray = objDataRange.Cells.Value
                    Rowdata = ConvertArraytoStringArray(oArray, rowIndex)
                    If Rowdata IsNot Nothing Then
                        LVBOM.Items.Add(New ListViewItem(Rowdata))
                    End If
                Next
                LVBOM.HeaderStyle = ColumnHeaderStyle.Clickable
            Else
                LVBOM.HeaderStyle = ColumnHeaderStyle.None
                ' Without headers, row StartRow is both the source of the column titles and the
                ' first data row.
                For rowIndex = StartRow To objRange.Rows.Count
                    objDataRange = objRange.EntireRow(rowIndex)
                    oArray = objDataRange.Cells.Value
                    Rowdata = ConvertArraytoStringArray(oArray, rowIndex)
                    If Rowdata IsNot Nothing Then
                        LVBOM.Items.Add(New ListViewItem(Rowdata))
                    End If
                Next
            End If

            ' No columns means the header row had no non-empty text, which is reported as
            ' unreadable data.
            If LVBOM.Columns.Count > 0 Then
                columnIndex = 0
                Dim Totalwidth As Integer = 0
                For columnIndex = 0 To LVBOM.Columns.Count - 1
                    LVBOM.Columns(columnIndex).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
                    ' Gives each column at least 6 pixels per header character after sizing it to
                    ' its content.
                    If LVBOM.Columns(columnIndex).Width < LVBOM.Columns(columnIndex).Text.Length * 6 Then
                        LVBOM.Columns(columnIndex).Width = LVBOM.Columns(columnIndex).Text.Length * 6
                    End If
                    Totalwidth += LVBOM.Columns(columnIndex).Width
                Next
                If Totalwidth < LVBOM.Width Then
                    ' Shares the leftover width equally, keeping 5 pixels spare. Example: list
                    ' width 547, columns totalling 400 over 3 columns gives CInt(142 / 3) = 47
                    ' added to each.
                    Dim remainWidthPerColumn As Integer = CInt((LVBOM.Width - Totalwidth - 5) / LVBOM.Columns.Count)
                    columnIndex = 0
                    For columnIndex = 0 To LVBOM.Columns.Count - 1
                        LVBOM.Columns(columnIndex).Width += remainWidthPerColumn
                    Next
                End If
            Else
                MsgBox(resManager.GetString("InvalidPartListFileCouldNotRetriveData"), MsgBoxStyle.OkOnly, Me.Text)
            End If

        Catch
            MsgBox(resManager.GetString("InvalidPartListFile"), MsgBoxStyle.OkOnly, Me.Text)
        Finally
            ' Closes the workbook and quits Excel on every path, including the exception path, so
            ' no Excel process is left open by this read.
            If Not objWb Is Nothing Then
                objWb.Close()
                objWb = Nothing
            End If
            If Not objWs Is Nothing Then
                objWs = Nothing
            End If
            If Not objApp Is Nothing Then
                objApp.Quit()
                objApp = Nothing
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Turns one row's 1-based (1, n) Value array into a zero-based string array. It returns
    ''' Nothing when none of the counted cells holds a value, and the callers use that to skip blank
    ''' rows.
    ''' </summary>
    Private Function ConvertArraytoStringArray(ByRef oArr As System.Array, ByVal rowNo As Integer) As String()

        Try
            ' Length of a one-row array equals its column count.
            Dim totalCol As Integer = oArr.Length
            Dim indexLoop As Integer
            ' Counts cells up to the first empty one. Example: values in columns 1 to 3 with
            ' column 4 empty adds 3 to usedColumnNumber.
            For indexLoop = 1 To totalCol
                If oArr(1, indexLoop) Is Nothing Then
                    'there is no value in column, exit for
                    Exit For
                End If
                usedColumnNumber += 1
            Next
            ' The total is carried over from earlier rows, so it is capped at this row's length to
            ' keep the indexing below inside the array.
            If usedColumnNumber > oArr.Length Then
                usedColumnNumber = oArr.Length
            End If
            ' VB array bounds are inclusive, so this holds usedColumnNumber + 1 strings; the last
            ' element stays Nothing.
            Dim rowArr(usedColumnNumber) As String
            Dim isValidRow As Boolean = False 'Flag to check if the row is valid row

            ' Empty-text cells become String.Empty, while Nothing cells stay Nothing and do not
            ' mark the row as valid.
            For indexLoop = 1 To usedColumnNumber
                If oArr(1, indexLoop) IsNot Nothing Then
                    If Convert.ToString(oArr(1, indexLoop)) <> String.Empty Then
                        rowArr(indexLoop - 1) = oArr(1, indexLoop).ToString
                    Else
                        rowArr(indexLoop - 1) = String.Empty
                    End If
                    isValidRow = True
                End If
            Next
            If isValidRow Then
                Return rowArr
            Else
                Return Nothing
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts a 1-based column number to Excel letters for up to two letters. Examples: 5 gives
    ''' "E", 26 gives "Z", 28 gives "AB", 52 gives "AZ". Numbers below 1 give an empty string.
    ''' </summary>
    Public Function ColumnNameFromIndex(ByVal vNumber As Object) As String
        Dim lDividend As Integer
        Dim lModulus As Integer
        Dim sAlpha As String
        If vNumber < 1 Then
            sAlpha = String.Empty
            Return sAlpha
        End If
        sAlpha = String.Empty
        ' Splits the number into whole 26s (lDividend) and the remainder (lModulus).
        lDividend = Math.DivRem(CInt(vNumber), 26, lModulus)
        If lDividend > 0 Then
            ' A remainder of 0 means the last letter is Z, and the first letter comes from one
            ' fewer group. For example, 52 is 2 groups remainder 0, which gives Chr(65) & "Z" =
            ' "AZ".
            If lModulus = 0 Then
                If lDividend > 1 Then
                    sAlpha = Chr(64 + lDividend - 1) & "Z"
                Else
                    sAlpha = "Z"
                End If
            Else
                sAlpha = Chr(64 + lDividend) & Chr(64 + lModulus)
            End If
        Else
            ' Numbers from 1 to 25 map straight to a letter, since Chr(64 + n) runs from "A"
            ' upward.
            sAlpha = Chr(64 + vNumber)
        End If
        Return sAlpha
    End Function

    ''' <summary>
    ''' Inserts the selected row's symbol once per unit of its quantity, with the user picking each
    ''' insertion point, and colours the row green or red by the result.
    ''' </summary>
    Private Sub ButtInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtInsert.Click

        If LVBOM.Items.Count = 0 Then
            MsgBox(resManager.GetString("NoItemToInsert"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If

        Dim ModelCodeColumnNumber As Integer = 0
        If TxtModelCode.Text <> String.Empty Then
            ' Char.IsDigit gets the text's first character through implicit conversion, so "12" is
            ' read as column 12 by CInt.
            If Char.IsDigit(TxtModelCode.Text) Then
                ModelCodeColumnNumber = CInt(TxtModelCode.Text)
            Else
                ' For letter input, only the first letter's code is used: "c" becomes "C", and 67
                ' - 64 = 3. A multi-letter entry such as "AB" therefore resolves to column 1.
                ModelCodeColumnNumber = AscW(TxtModelCode.Text.ToUpper) - 64
            End If
        End If

        If LVBOM.SelectedItems.Count = 0 Then
            MsgBox(resManager.GetString("SelectItemToInsert"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        Else
            If TxtModelCode.Text = String.Empty Then
                If IsSearchByModelCode Then
                    MsgBox(resManager.GetString("EnterModelCodeColumnNumber"), MsgBoxStyle.OkOnly, Me.Text)
                Else
                    MsgBox(resManager.GetString("EnterPartNumberColumnNumber"), MsgBoxStyle.OkOnly, Me.Text)
                End If
                Exit Sub
            ElseIf ModelCodeColumnNumber <= 0 Or ModelCodeColumnNumber > LVBOM.Columns.Count Then
                If IsSearchByModelCode Then
                    MsgBox(resManager.GetString("EnterValidModelCodeColumnNumber"), MsgBoxStyle.OkOnly, Me.Text)
                Else
                    MsgBox(resManager.GetString("EnterValidPartNumberColumnNumber"), MsgBoxStyle.OkOnly, Me.Text)
                End If
                Exit Sub
            End If

            Dim ModelCode As String = String.Empty
            Dim PartNumber As String = String.Empty
            Dim oMaterial As String = String.Empty
            Dim oWastage As String = String.Empty
            Dim x As Double
            Dim y As Double
            Dim SymbolId As ObjectId

            ' Column 1 reads the item's own Text; other columns use the zero-based SubItems
            ' collection, where SubItems(0) is that same Text.
            If ModelCodeColumnNumber = 1 Then    ' For index zero first column
                If LVBOM.SelectedItems(0).Text = String.Empty Then Exit Sub
                ModelCode = LVBOM.SelectedItems(0).Text.Trim
            ElseIf TxtModelCode.Text <> String.Empty And ModelCodeColumnNumber <= LVBOM.Columns.Count Then
                ModelCode = LVBOM.SelectedItems(0).SubItems(ModelCodeColumnNumber - 1).Text.Trim
            Else
                If IsSearchByModelCode Then
                    MsgBox(resManager.GetString("EnterModelCodeColumnNumber"), MsgBoxStyle.OkOnly, Me.Text)
                Else
                    MsgBox(resManager.GetString("EnterPartNumberColumnNumber"), MsgBoxStyle.OkOnly, Me.Text)
                End If
                Exit Sub
            End If

            If ModelCode = String.Empty Then
                If IsSearchByModelCode Then
                    MsgBox(resManager.GetString("ModelCodeIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                Else
                    MsgBox(resManager.GetString("PartNumberIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                End If
                Exit Sub
            ElseIf ModelCode <> String.Empty Then
                Try
                    ' The dialog is hidden while AutoCAD prompts for points in the drawing;
                    ' Finally shows it again even if the insert throws.
                    Me.Visible = False
                    Dim MyDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
                    Dim NoOfComps As Integer = 1
                    ' The quantity cell's text is converted implicitly to Integer. A quantity of 0
                    ' skips the loop, so nothing is inserted and the row keeps its colour.
                    If QTYColumnNo = 1 Then
                        NoOfComps = LVBOM.SelectedItems(0).Text.Trim
                    ElseIf QTYColumnNo > 1 Then
                        NoOfComps = LVBOM.SelectedItems(0).SubItems(QTYColumnNo - 1).Text.Trim
                    End If

                    For compIndex As Integer = 1 To NoOfComps
                        ' Passing True asks the user for each insertion point, so x and y are left
                        ' at their default of 0.
                        If Me.InsertSymbol(ModelCode, x, y, SymbolId, True, LVBOM.SelectedItems(0).Index) Then
                            LVBOM.SelectedItems(0).BackColor = Color.PaleGreen
                            ' Update display properties
                            Dim Symbolproperty As New HyDrawCAD_InsertSymbol.SymbolProperty(MyDoc)
                            Symbolproperty.UpdateAllDisplayPropertyValue(SymbolId)
                            Symbolproperty = Nothing
                        Else
                            LVBOM.SelectedItems(0).BackColor = Color.Red
                            Exit For
                        End If
                    Next
                    ' Restores the AutoCAD command prompt after the inserts.
                    HyDrawCAD_CommonFunction.MiscMethods.acedPostCommandPrompt()
                Catch ex As System.Exception
                    LVBOM.SelectedItems(0).BackColor = Color.Red
                    AddLogText("Row No. " & LVBOM.SelectedItems(0).Index + 1 & " : " & ex.Message)
                Finally
                    Me.Visible = True
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Inserts every row in order. The first symbol is placed interactively. The user is then asked
    ''' for each next point until they choose the Automatic keyword, and from then on symbols are
    ''' laid out left to right from the previous symbol's extents. The form closes only if every row
    ''' succeeded.
    ''' </summary>
    Private Sub ButtInsertAll_Click(sender As System.Object, e As System.EventArgs) Handles ButtInsertAll.Click

        If LVBOM.Items.Count = 0 Then
            MsgBox(resManager.GetString("NoItemToInsert"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If

        Dim ModelCodeColumnNumber As Integer = 0
        If TxtModelCode.Text <> String.Empty Then
            If Char.IsDigit(TxtModelCode.Text) Then
                ModelCodeColumnNumber = CInt(TxtModelCode.Text)
            Else
                ModelCodeColumnNumber = AscW(TxtModelCode.Text.ToUpper) - 64
            End If
        End If

        ' An empty box also lands here because the column stays 0, so the empty-text branch below
        ' is reached only with a nonzero column.
        If ModelCodeColumnNumber <= 0 Then
            MsgBox(resManager.GetString("EnterValidColumnNumber"), MsgBoxStyle.OkOnly, Me.Text)
            TxtModelCode.Text = String.Empty
            Exit Sub
        Else
            If TxtModelCode.Text = String.Empty Then
                If IsSearchByModelCode Then
                    MsgBox(resManager.GetString("EnterModelCodeColumnNumber"), MsgBoxStyle.OkOnly, Me.Text)
                Else
                    MsgBox(resManager.GetString("EnterPartNumberColumnNumber"), MsgBoxStyle.OkOnly, Me.Text)
                End If
                Exit Sub
            ElseIf ModelCodeColumnNumber > LVBOM.Columns.Count Then
                If IsSearchByModelCode Then
                    MsgBox(resManager.GetString("EnterValidModelCodeColumnNumber"), MsgBoxStyle.OkOnly, Me.Text)
                Else
                    MsgBox(resManager.GetString("EnterValidPartNumberColumnNumber"), MsgBoxStyle.OkOnly, Me.Text)
                End If
                Exit Sub
            End If
        End If

        ' Buttons are disabled and the form hidden while prompts run in the drawing; they are
        ' enabled again after the loop.
        ButtCancel.Enabled = False
        ButtInsert.Enabled = False
        ButtInsertAll.Enabled = False
        Me.Visible = False
        Dim boolIsAllSymbolsInserted As Boolean = True

        Dim MyDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim MyEditor As Editor = MyDoc.Editor

        ' xMax is the limit on X-axis
        Dim xMax As Double = 100
        ' Becomes True once the user picks the Automatic keyword, and every later symbol is then
        ' placed without prompting.
        Dim SymbolInserted As Boolean = False
        ' Tells whether the first, interactively placed symbol exists yet; its extents set xMax
        ' and the starting corner for the layout.
        Dim firstCompPlaced As Boolean = False
        ' Drawing units from the active document decide whether the 10-unit gap behind xMax is
        ' converted from millimetres to inches.
        Dim Settings As HyDrawCAD2022_Utility.Settings = HyDrawCAD2022_Utility.CUtility.ReadData(Core.Application.DocumentManager.MdiActiveDocument)

        Dim SymbolProp As New HyDrawCAD_InsertSymbol.SymbolProperty(MyDoc)

        ' Upper-right corner of the last laid-out symbol's extents; the next automatic symbol is
        ' placed from it.
        Dim LeftCorner As Point3d
        Dim PrevMaxHeight As Double
        Dim PrevHeight As Double
        Dim x As Double
        Dim y As Double
        Dim SymbolId As ObjectId

        ' A failed row marks the overall result as failed and moves on; rows are not retried.
        For index As Integer = 0 To LVBOM.Items.Count - 1
            Dim ModelCode As String = String.Empty
            Dim oSystem As String = String.Empty
            Dim oComponent As String = String.Empty
            Dim oSubComponent As String = String.Empty

            ' Same column rule as in ButtInsert_Click: column 1 reads Text, other columns use
            ' SubItems(n - 1).
            If ModelCodeColumnNumber = 1 Then
                ModelCode = LVBOM.Items(index).Text.Trim
            ElseIf TxtModelCode.Text <> String.Empty And ModelCodeColumnNumber <= LVBOM.Columns.Count And ModelCodeColumnNumber > 0 Then
                ModelCode = LVBOM.Items(index).SubItems(ModelCodeColumnNumber - 1).Text.Trim
            End If

            If ModelCode = String.Empty Then
                If IsSearchByModelCode Then
                    AddLogText("Row No. " & index + 1 & " : " & resManager.GetString("ModelCodeIsEmpty"))
                Else
                    AddLogText("Row No. " & index + 1 & " : " & resManager.GetString("PartNumberIsEmpty"))
                End If
                LVBOM.Items(index).BackColor = Color.Red
                boolIsAllSymbolsInserted = False
            Else
                Dim NoOfComps As Integer = 1
                ' As in single insert, the quantity cell decides how many symbols this row gets,
                ' and 0 inserts none.
                Try
                    If QTYColumnNo = 1 Then
                        NoOfComps = LVBOM.Items(index).Text.Trim
                    ElseIf QTYColumnNo > 1 Then
                        NoOfComps = LVBOM.Items(index).SubItems(QTYColumnNo - 1).Text.Trim
                    End If
                Catch ex As InvalidCastException
                    NoOfComps = 0
                    AddLogText("Row No. " & index + 1 & " : " & ex.Message)
                    LVBOM.Items(index).BackColor = Color.Red
                    boolIsAllSymbolsInserted = False
                End Try

                For compIndex As Integer = 1 To NoOfComps
                    ' Only the first symbol of the whole run is placed interactively; later rows
                    ' never reach this branch again.
                    If firstCompPlaced = False Then
                        'place the first symbol interactively (automatic)
                        If Me.InsertSymbol(ModelCode, x, y, SymbolId, True, index) Then
                            LVBOM.Items(index).BackColor = Color.PaleGreen
                            'place the symbol in center of screen x-axis (there shound be some space kep of alteast (10 mm) for ballooning.
                            Me.GetSybmolInsertionData(MyDoc, SymbolId, LeftCorner, PrevMaxHeight)
                            ' The limit is 10 units right of the first symbol's right edge. In
                            ' inch drawings that is Math.Round(10 / 25.4, 6) = 0.393701, e.g. an
                            ' edge at X = 5 gives xMax = 5.393701.
                            If Settings.DrawingUnit = HyDrawCAD2022_Utility.Settings.EnumUnitType.Inches Then
                                'put 10 mm gap between bballoons
                                xMax = LeftCorner.X + Math.Round(10 / 25.4, 6)
                            Else
                                xMax = LeftCorner.X + 10
                            End If
                            firstCompPlaced = True
                        Else
                            'set red color to indicate fail placing symbol
                            LVBOM.Items(index).BackColor = Color.Red
                            boolIsAllSymbolsInserted = False
                            Exit For
                        End If

                    Else
                        'this second symbol place automatically without asking the insertion point
                        If SymbolInserted = False Then
                            ' Place swmbol asking insertion point each time
                            Dim insOpt As PromptPointOptions = _
                                    New PromptPointOptions(vbLf & resManager.GetString("SpecifyNextInsertionPointOr") & " ")
                            ' The keyword is also the default, so pressing Enter chooses automatic
                            ' layout just like typing it.
                            insOpt.Keywords.Add(resManager.GetString("Automatic"))
                            insOpt.Keywords.Default = resManager.GetString("Automatic")
                            Dim getPointResult As PromptPointResult = MyEditor.GetPoint(insOpt)
                            ' Cancelling the prompt ends this row's quantity loop only. The row
                            ' keeps its colour, the run is not marked failed, and the next row
                            ' prompts again.
                            If getPointResult.Status <> PromptStatus.OK And getPointResult.Status <> PromptStatus.Keyword Then
                                Exit For
                            Else
                                If getPointResult.Status = PromptStatus.Keyword Then
                                    ' Choosing Automatic switches every following symbol to
                                    ' automatic placement.
                                    SymbolInserted = True
                                    'calculate left-bottom corner on screen
                                    x = LeftCorner.X
                                    y = LeftCorner.Y
                                    'place the next symbol automatic
                                    If Me.InsertSymbol(ModelCode, x, y, SymbolId, False, index) Then
                                        LVBOM.Items(index).BackColor = Color.PaleGreen
                                        ' PrevMaxHeight is passed both as the running maximum
                                        ' height and as the previous height for this first
                                        ' automatic symbol.
                                        RelocateSybmol(MyDoc, SymbolId, xMax, LeftCorner, PrevMaxHeight, SymbolProp, PrevMaxHeight)
                                        'relocate symbol so that it does not over lap
                                        SymbolProp.UpdateAllDisplayPropertyValue(SymbolId)
                                        GetSybmolInsertionData(MyDoc, SymbolId, LeftCorner, PrevHeight)

                                    Else
                                        'set red color to indicate fail placing symbol
                                        LVBOM.Items(index).BackColor = Color.Red
                                        boolIsAllSymbolsInserted = False
                                        Exit For
                                    End If
                                Else
                                    'taken care of the first symbol insertion
                                    x = getPointResult.Value.X
                                    y = getPointResult.Value.Y
                                    ' A symbol placed at a picked point is not relocated, and
                                    ' LeftCorner is not updated from it.
                                    If Me.InsertSymbol(ModelCode, x, y, SymbolId, False, index) Then
                                        LVBOM.Items(index).BackColor = Color.PaleGreen
                                    Else
                                        LVBOM.Items(index).BackColor = Color.Red
                                        boolIsAllSymbolsInserted = False
                                        Exit For
                                    End If
                                End If
                            End If
                        Else
                            'insert symbols from left to right in single row
                            x = LeftCorner.X
                            y = LeftCorner.Y
                            'place the next symbol automatic
                            If Me.InsertSymbol(ModelCode, x, y, SymbolId, False, index) Then
                                LVBOM.Items(index).BackColor = Color.PaleGreen
                                ' The symbol is first inserted at LeftCorner and then moved so its
                                ' extents start 0.25 units to the right of the previous symbol,
                                ' wrapping once past xMax. GetSybmolInsertionData then makes this
                                ' symbol the reference for the next one.
                                RelocateSybmol(MyDoc, SymbolId, xMax, LeftCorner, PrevMaxHeight, SymbolProp, PrevHeight)
                                'relocate symbol so that it does not over lap
                                GetSybmolInsertionData(MyDoc, SymbolId, LeftCorner, PrevHeight)

                            Else
                                'set red color to indicate fail placing symbol
                                LVBOM.Items(index).BackColor = Color.Red
                                boolIsAllSymbolsInserted = False
                                Exit For
                            End If
                        End If
                    End If
                Next

            End If
        Next

        ' Releases the shared SymbolProperty and restores the command prompt before the result
        ' decides whether the form closes.
        SymbolProp = Nothing
        HyDrawCAD_CommonFunction.MiscMethods.acedPostCommandPrompt()
        ButtCancel.Enabled = True
        ButtInsert.Enabled = True
        ButtInsertAll.Enabled = True
        ' On full success the form is disposed, which clears myInstance through the Disposed
        ' handler. Otherwise it reappears so the red rows and the log can be checked.
        If boolIsAllSymbolsInserted = True Then
            Me.Dispose()
        Else
            Me.Visible = True
            ButtInsert.Enabled = True
            ButtInsertAll.Enabled = True
            ButtCancel.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Reads a placed block's geometric extents and returns the upper-right corner (MaxPoint) and
    ''' the height, which are the reference values for the next automatic placement.
    ''' </summary>
    Private Sub GetSybmolInsertionData(ByVal acDoc As Document, ByVal SymbolID As ObjectId, ByRef LeftConrner As Point3d, ByRef MaxHeight As Double)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            ' Open the block reference for read
            Dim br As BlockReference = acTrans.GetObject(SymbolID, OpenMode.ForRead)
            ' The height is the Y span of the extents. Example: extents from (2, 1) to (6, 4) give
            ' MaxHeight 3 and corner (6, 4).
            Dim oext As Extents3d = br.GeometricExtents
            MaxHeight = oext.MaxPoint.Y - oext.MinPoint.Y
            LeftConrner = br.GeometricExtents.MaxPoint
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Moves an inserted block so that its extents' lower-left corner lands next to the previous
    ''' symbol. It starts a new row at X = 0 when the symbol would pass xMax, redraws its balloons,
    ''' and hands back the new upper-right corner through LeftConrner.
    ''' </summary>
    Private Sub RelocateSybmol(ByVal acDoc As Document, ByVal SymbolID As ObjectId, ByVal xMax As Double, ByRef LeftConrner As Point3d, ByRef MaxHeight As Double, ByVal symbolProp As HyDrawCAD_InsertSymbol.SymbolProperty, ByVal prevHeight As Double)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            ' Open the block reference for write
            Dim br As BlockReference = acTrans.GetObject(SymbolID, OpenMode.ForWrite)
            Dim oext As Extents3d = br.GeometricExtents
            Dim symbolWidth As Double = oext.MaxPoint.X - oext.MinPoint.X
            Dim symbolHeight As Double = oext.MaxPoint.Y - oext.MinPoint.Y
            ' The target point is 0.25 units to the right of the previous corner, with Y lowered
            ' by prevHeight to that symbol's base.
            Dim newX As Double = LeftConrner.X
            Dim newY As Double = LeftConrner.Y - prevHeight
            newX = newX + 0.25
            ' MaxHeight holds the tallest symbol seen and is written back to the caller's variable
            ' by reference.
            If MaxHeight < symbolHeight Then MaxHeight = symbolHeight
            ' Wrap rule. Example: previous corner (12, 8), prevHeight 3, width 4, xMax 14 gives
            ' 12.25 + 4 = 16.25 > 14, so X becomes 0 and Y becomes 5 + MaxHeight + 0.25.
            If newX + symbolWidth > xMax Then
                'copy the symbol down
                newX = 0
                newY = newY + MaxHeight + 0.25
            End If

            'relocate the symbol
            Dim newLoc As New Point3d(newX, newY, 0)
            ' Moves the block by the vector from its current extents' minimum point to newLoc, so
            ' its lower-left corner lands exactly on newLoc.
            Dim mat As Matrix3d = Matrix3d.Displacement(oext.MinPoint.GetVectorTo(newLoc))
            br.TransformBy(mat)

            ' Balloons are redrawn within the same transaction so they follow the moved block
            ' before commit.
            symbolProp.ReDrawSymbolsBalloons(acTrans, br, True, True)
            acTrans.TransactionManager.QueueForGraphicsFlush()
            LeftConrner = br.GeometricExtents.MaxPoint
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        ' Runs after the transaction is disposed, so the screen shows the committed move.
        acDoc.Editor.UpdateScreen()
    End Sub

    ' ==========================================================================================================================
    '   Subroutine:     AddLogText
    '   Parameters:     LogText
    '   Returns:        none
    '   Purpose:        Appends text to the log
    ' ==========================================================================================================================
    Private Sub AddLogText(ByVal LogText As String)
        ' Entries are separated by a blank line; Log.LogText is shared, so entries build up until
        ' the form closes and clears it.
        If Log.LogText <> "" Then
            Log.LogText = Log.LogText & vbCrLf & vbCrLf & LogText
        Else
            Log.LogText = LogText
        End If
    End Sub

    ''' <summary>
    ''' Finds the symbol for a code, asks the user to choose when several match, resolves the
    ''' library's data and drawing folders, and inserts the symbol through CInsertSymbol. It returns
    ''' True with SymbolId set on success; lookup failures are logged with RowNumber + 1, which is
    ''' the list row, not the worksheet row.
    ''' </summary>
    Private Function InsertSymbol(ByVal modelCode As String, ByVal x As Double, ByVal y As Double, ByRef SymbolId As ObjectId, ByVal oAskInsertionPoint As Boolean, ByVal RowNumber As Integer) As Boolean
        Dim CElecData As New ComponentData
        Dim dTable As New Data.DataTable
        If IsSearchByModelCode Then
            dTable = CElecData.GetSymbolNamesFromModelCode(modelCode)
        Else
            dTable = CElecData.GetSymbolNamesFromPartNumber(modelCode)
        End If

        Dim DrawingName As String = String.Empty
        Dim LibraryID As Integer

        ' No match means nothing is linked to the code, so the row is only logged.
        If dTable.Rows.Count = 0 Then
            If IsSearchByModelCode Then
                AddLogText("Row No. " & RowNumber + 1 & " : " & resManager.GetString("ModelCode") & " '" & modelCode & "' " & resManager.GetString("DoesNotExistsInTheLibraryOrNoSymboIIsLinkedWithIt"))
            Else
                AddLogText("Row No. " & RowNumber + 1 & " : " & resManager.GetString("PartNumber") & " '" & modelCode & "' " & resManager.GetString("DoesNotExistsInTheLibraryOrNoSymboIIsLinkedWithIt"))
            End If
            CElecData.Dispose()
            Return False
        Else
            ' Several candidate symbols open fSelectSymbol modally; an empty choice returns False
            ' without a log entry.
            If dTable.Rows.Count > 1 Then
                'Display list of symbols
                fSelectSymbol.SetResourceManager(resManager)
                Dim firstCompListBox = New fSelectSymbol(dTable, modelCode, IsSearchByModelCode)
                firstCompListBox.ShowDialog()

                DrawingName = firstCompListBox.SelectedDrawingName
                If DrawingName <> String.Empty Then
                    ' The chosen name is matched back to its row to get that symbol's LibraryID.
                    For i As Integer = 0 To dTable.Rows.Count - 1
                        If dTable.Rows(i)("SymbolName").ToString = DrawingName Then
                            LibraryID = Integer.Parse(dTable.Rows(i)("LibraryID"))
                            Exit For
                        End If
                    Next
                Else
                    CElecData.Dispose()
                    Return False
                End If

            Else
                DrawingName = dTable.Rows(0)("SymbolName").ToString
                LibraryID = Integer.Parse(dTable.Rows(0)("LibraryID"))
            End If
            dTable = Nothing

            Dim CGen As New HyDrawGenData

            ' A LibraryID of 0 falls back to the library named "Hydraulic Symbols"; if that is not
            ' found either, the insert is abandoned.
            If LibraryID = 0 Then LibraryID = CGen.GetLibraryID("Hydraulic Symbols")
            If LibraryID = 0 Then
                AddLogText(resManager.GetString("TheSymbolDoesnotExistInYourLibrary"))
                CGen.Dispose()
                CElecData.Dispose()
                Return False
            End If

            dTable = CGen.GetLibraryDetail(LibraryID)
            Dim utility As New HyDrawCAD2022_Utility.CUtility
            Dim DatabaseName As String = CStr(dTable.Rows(0)("DatabaseName"))
            Dim LibraryPath As String = CStr(dTable.Rows(0)("SymbolLibraryPath"))
            Dim LibraryName As String = CStr(dTable.Rows(0)("LibraryName"))
            Dim DataLibraryPath As String = String.Empty
            Dim DrawingFolderPath As String = String.Empty
            ' Sub-system libraries live under SubSystemDataPath; other libraries live in their own
            ' folder under SymbolLibraryPath.
            If dTable.Rows(0)("IsSubSystem") = True Then
                DataLibraryPath = utility.SubSystemDataPath & "\MenuData\" & DatabaseName
                DrawingFolderPath = utility.SubSystemDataPath & "\Symbols"
            Else
                DataLibraryPath = utility.SymbolLibraryPath & "\" & LibraryPath & "\MenuData\" & DatabaseName
                DrawingFolderPath = utility.SymbolLibraryPath & "\" & LibraryPath & "\Symbols"
            End If
            dTable = Nothing
            Dim CDlib As New SymbolLibraryData(DataLibraryPath)
            Dim dTable2 As Data.DataTable
            dTable2 = CDlib.GetSymbolDetailsByDrawingName(DrawingName)
            CDlib.Dispose()
            CDlib = Nothing
            Dim CowlNo = String.Empty
            Dim DrawingLocation As String = String.Empty
            Dim SymbolTypeID As Integer
            Dim ComponentTypeID As Integer
            If Not dTable2 Is Nothing Then
                ' When several detail rows come back, the values from the last row that converts
                ' are the ones used.
                For i As Integer = 0 To dTable2.Rows.Count - 1
                    Try
                        CowlNo = CStr(dTable2.Rows(i)("Path"))
                        SymbolTypeID = CInt(dTable2.Rows(i)("ApplicationID"))
                        ComponentTypeID = CInt(utility.isNullThenBlank(dTable2.Rows(i)("ComponentTypeID")))
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                Next
                Dim zInsertSymbol As New HyDrawCAD_InsertSymbol.CInsertSymbol
                DrawingLocation = DrawingFolderPath & "\" & CowlNo & "\" & CowlNo & "dwg"
                zInsertSymbol.DrawingFolderPath = DrawingLocation
                zInsertSymbol.DrawingName = DrawingName & ".dwg"
                zInsertSymbol.SymbolType = CGen.GetApplicationName(SymbolTypeID)
                zInsertSymbol.ComponentType = CElecData.GetCompTypeFromCompTypeID(ComponentTypeID)
                zInsertSymbol.AskInsertionPoint = oAskInsertionPoint
                zInsertSymbol.InsertPointX = x
                zInsertSymbol.InsertPointY = y
                zInsertSymbol.DataLibrary = LibraryName
                zInsertSymbol.SymbolType = CGen.GetApplicationName(SymbolTypeID)
                If IsSearchByModelCode Then
                    zInsertSymbol.ModelCode = modelCode
                Else
                    zInsertSymbol.PartNumber = modelCode
                End If

                CGen.Dispose()
                CGen = Nothing

                CElecData.Dispose()
                CElecData = Nothing

                Dim errInfo As String = String.Empty
                ' The third argument False is passed straight to CInsertSymbol; on failure its
                ' error text is shown in a message box rather than the log.
                If zInsertSymbol.InsertSymbol(SymbolId, errInfo, False) = False Then
                    MsgBox(errInfo, MsgBoxStyle.OkOnly, Me.DIALOGBOXCAPTION)
                    zInsertSymbol = Nothing
                    Return False
                Else
                    zInsertSymbol = Nothing
                    ' After a successful insert the new symbol is passed to the objects manager
                    ' for the active system.
                    HyDrawObjectsManager.UpdateActiveHyDrawSystem(SymbolId)
                    utility = Nothing
                    Return True
                End If
            Else
                utility = Nothing
                CGen.Dispose()
                CElecData.Dispose()
                AddLogText(resManager.GetString("TheSymbolDoesnotExistInYourLibrary"))
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' True only for a non-empty run of ASCII letters, e.g. "AB"; digits, spaces or accented
    ''' letters fail.
    ''' </summary>
    Private Function IsAlphabetic(ByVal str As String)
        Dim re As New System.Text.RegularExpressions.Regex("^[a-zA-Z]+$")
        Return re.IsMatch(str)
    End Function

    ''' <summary>
    ''' Accepts a column given as a number or as letters, and clears anything else after warning.
    ''' Clearing raises this event again with empty text, which passes.
    ''' </summary>
    Private Sub TxtColName_TextChanged(sender As System.Object, e As System.EventArgs) Handles TxtModelCode.TextChanged
        If TxtModelCode.Text.Trim <> String.Empty Then
            If Not IsNumeric(TxtModelCode.Text) Then
                If IsAlphabetic(TxtModelCode.Text) = False Then
                    MsgBox(resManager.GetString("EnterAValidColumnNumber"), MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    TxtModelCode.Text = String.Empty
                    Exit Sub
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Frees the single-instance slot so GetInstance can create a new form.
    ''' </summary>
    Private Sub fInsertfromBOM_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        myInstance = Nothing

    End Sub

    ''' <summary>
    ''' resManager must already be set through SetResourceManager, or localising the controls here
    ''' fails.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        resManager.UpdateFromResourceFile(Controls, Me.Text)
        DIALOGBOXCAPTION = resManager.GetString("InsertFromPartsList")
        oLog = New Log
    End Sub

    ''' <summary>
    ''' Modeless window that shows Log.LogText; BtnLog recreates it if it was disposed.
    ''' </summary>
    Private oLog As Log

    Private Sub LVBOM_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles LVBOM.SelectedIndexChanged
        If LVBOM.SelectedItems.Count > 0 Then ButtInsert.Enabled = True
    End Sub

    ''' <summary>
    ''' Position is set after the form is shown because StartPosition is Manual.
    ''' </summary>
    Private Sub fInsertfromBOM_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Restores the header choice, fills the start row and column from the default parts-list
    ''' format, and switches to part-number search when the criteria file asks for it. All of this
    ''' has to happen before Browse reads a file.
    ''' </summary>
    Private Sub fInsertfromBOM_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LVBOM.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)

        ' Setting Checked raises CheckedChanged when the value changes, which also updates the
        ' label and saves the setting again.
        If My.Settings.IncludeHeader = True Then
            ChkHeader.Checked = True
        Else
            ChkHeader.Checked = False
        End If

        Dim Settings As New HyDrawCAD2022_Utility.Settings
        Settings = HyDrawCAD2022_Utility.CUtility.ReadData(Core.Application.DocumentManager.MdiActiveDocument)
        LoadPartslistFormats()
        Dim Templates As Formats = Nothing
        If oPartsList IsNot Nothing AndAlso oPartsList.Lists("PartsList").Format IsNot Nothing Then
            Dim DefaultTmplt As String = oPartsList.Lists("PartsList").DefaultFormat
            ' Format names are compared after trimming, and the first match is taken.
            For TemplatesCount As Integer = 0 To oPartsList.Lists("PartsList").Format.Length - 1
                If oPartsList.Lists("PartsList").Format(TemplatesCount).Name.Trim = DefaultTmplt.Trim Then
                    Templates = oPartsList.Lists("PartsList").Format(TemplatesCount)
                    Exit For
                End If
            Next
        End If
        ' The format's start row and column are applied only when it names a template.
        If Templates IsNot Nothing AndAlso Templates.TemplatePath <> "" Then
            TxtStartingRowNo.Text = Templates.StartRow
            TxtModelCode.Text = Templates.StartColumn
        End If

        ' Any value other than "PARTNUMBER" keeps the model-code search and its label.
        Dim oSearchCriteria As SearchCriteria = ReadSearchCriteriaXmlFile()
        If oSearchCriteria.SearchUsing = "PARTNUMBER" Then
            IsSearchByModelCode = False
            Label2.Text = resManager.GetString("PartNumberColumnNumber")
        End If

        Settings = Nothing
    End Sub

    ''' <summary>
    ''' Deserializes the search-criteria XML from the utility's settings path; it starts from a new
    ''' SearchCriteria, which is returned unchanged if the catch handles a failure.
    ''' </summary>
    Private Function ReadSearchCriteriaXmlFile() As SearchCriteria
        Dim oSearchCriteria As New SearchCriteria
        Dim utility As New HyDrawCAD2022_Utility.CUtility
        Try
            Dim x As New XmlSerializer(GetType(SearchCriteria))
            Dim SettingFile As String = utility.SearchCriteriaSettingsFile
            Dim R As StreamReader = Nothing
            R = New StreamReader(SettingFile)
            Try
                oSearchCriteria = CType(x.Deserialize(R), SearchCriteria)
            Finally
                R.Close()
            End Try
        Catch ex As Exception

        End Try
        Return oSearchCriteria
    End Function

    ''' <summary>
    ''' Fills oPartsList from the lists settings XML and warns when the PartsList entry has no
    ''' formats.
    ''' </summary>
    Private Sub LoadPartslistFormats()

        Dim serializer As New XmlSerializer(GetType(ListSettings))
        Dim Utility As New HyDrawCAD2022_Utility.CUtility
        Dim settingsFile As String = Utility.ListsSettingsFile
        Utility = Nothing
        Dim reader As New StreamReader(settingsFile)
        Try
            oPartsList = CType(serializer.Deserialize(reader), ListSettings)
        Catch ex As InvalidOperationException
            MsgBox(resManager.GetString("NoPartsListFormatExistsCreateAPartsListFormatAndTryAgain"), MsgBoxStyle.OkOnly, Nothing)
            Exit Sub
        Finally
            reader.Close()
        End Try

        ' A null Format array means no formats exist yet, so the user is told to create one first.
        If oPartsList.Lists("PartsList").Format Is Nothing Then
            MsgBox(resManager.GetString("NoPartsListFormatExistsCreateAPartsListFormatAndTryAgain"), MsgBoxStyle.OkOnly, Nothing)
        Else
        End If
    End Sub

    ''' <summary>
    ''' Clears non-numeric row numbers. Zero or negative values only trigger a warning and are left
    ''' in the box.
    ''' </summary>
    Private Sub TxtStartingRowNo_TextChanged(sender As System.Object, e As System.EventArgs) Handles TxtStartingRowNo.TextChanged
        If TxtStartingRowNo.Text.Trim <> String.Empty Then
            If Not IsNumeric(TxtStartingRowNo.Text) Then
                MsgBox(resManager.GetString("EnterAValidRowNumber"), MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                TxtStartingRowNo.Text = String.Empty
            Else
                If CDbl(TxtStartingRowNo.Text) <= 0 Then
                    MsgBox(resManager.GetString("RowNoShouldBeGraterThanZero"), MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Relabels the row box as the header row or the first data row, and saves the choice so Load
    ''' restores it next time.
    ''' </summary>
    Private Sub ChkHeader_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkHeader.CheckedChanged
        If ChkHeader.Checked = False Then
            LblStRowNo.Text = resManager.GetString("PartListStartingRowAt") ' "Part List starting row at"
            My.Settings.IncludeHeader = False
        Else
            LblStRowNo.Text = resManager.GetString("PartListHeaderRowAt") ' "Part List Header row at"
            My.Settings.IncludeHeader = True
        End If
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Recreates the log window if it was closed and shows it modelessly, so the user can keep
    ''' working in the form.
    ''' </summary>
    Private Sub BtnLog_Click(sender As System.Object, e As System.EventArgs) Handles BtnLog.Click
        If oLog.IsDisposed Or oLog Is Nothing Then oLog = New Log
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oLog)
    End Sub

    ''' <summary>
    ''' Clears the shared log text so the next session starts empty, and closes the log window if it
    ''' is still open.
    ''' </summary>
    Private Sub fInsertfromBOM_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Log.LogText = ""
        If oLog IsNot Nothing Then
            If oLog.IsDisposed = False Then oLog.Close()
        End If
    End Sub

End Class
