#Region "Import Command"

Imports System.Data.OleDb

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports System.Math

Imports System.Xml

Imports HyDrawCAD2022_Utility
Imports HyDrawCAD2022_Utility.CUtility
Imports HyDrawCAD_CommonFunction.MiscMethods

Imports HyDrawCAD_PartsList.CreateUpdatePartsList

#End Region

Partial Public Class FPartsList
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Merges rows whose item numbers share a base part and whose non-empty ComponentType matches,
    ''' for example "12A1" and "12A2" both giving base "12A". Each surviving row restarts at
    ''' quantity 1 and absorbs later matches: its quantity is incremented, each absorbed row gets
    ''' Quantity "NA" and is skipped from then on, and ItemID becomes the base (prefixed by the
    ''' first row's assembly ID when one is set). Names are joined with ";", so two matches give
    ''' "h1;h2".
    ''' </summary>
    Public Sub NamingFormatOption5()

        Dim i, j As Short
        Dim Part1Str As String = String.Empty
        Dim Part2Str As String = String.Empty
        Dim MainItem As String

        Dim objComponent As New HyDrawCAD_DataInterface.ComponentData

        For i = 0 To partsListTable.Rows.Count - 1

            ' Rows already absorbed by an earlier row carry "NA" and are neither reset nor used as
            ' a base again.
            If partsListTable.Rows(i).Item("Quantity") <> "NA" Then

                partsListTable.Rows(i).Item("Quantity") = 1

                Dim asscID As String = partsListTable.Rows(i).Item("AssemblyID")
                Dim ItemNo As String = partsListTable.Rows(i).Item(0)

                ' The assembly ID text is removed from the item number before splitting, so only
                ' the item's own numbering decides the base part.
                If asscID.Trim <> "" Then
                    If partsListTable.Rows(i).Item(0).Trim.StartsWith(asscID) Then
                        ItemNo = partsListTable.Rows(i).Item(0).ToString.TrimStart.Substring(asscID.Length)
                    End If
                End If

                If isItemIdInOption5Format(ItemNo, Part1Str, Part2Str) = True Then
                    ' Part1Str is passed ByRef and overwritten on every call in the inner loop, so
                    ' the base is copied here first for comparison.
                    MainItem = Part1Str

                    For j = i + 1 To partsListTable.Rows.Count - 1

                        If partsListTable.Rows(j).Item("Quantity").ToString <> "NA" Then

                            Dim asscID1 As String = partsListTable.Rows(j).Item("AssemblyID")
                            Dim ItemNo1 As String = partsListTable.Rows(j).Item(0)

                            If asscID1.Trim <> "" Then
                                If partsListTable.Rows(j).Item(0).Trim.StartsWith(asscID1) Then
                                    ItemNo1 = partsListTable.Rows(j).Item(0).ToString.TrimStart.Substring(asscID1.Length)
                                End If
                            End If

                            If isItemIdInOption5Format(ItemNo1, Part1Str, Part2Str) = True Then
                                ' The base comparison ignores case, so "12a" and "12A" merge.
                                If UCase(MainItem) = UCase(Part1Str) Then

                                    If partsListTable.Rows(i).Item("ComponentType") = partsListTable.Rows(j).Item("ComponentType") And partsListTable.Rows(i).Item("ComponentType") <> String.Empty Then
                                        partsListTable.Rows(i).Item("Quantity") = partsListTable.Rows(i).Item("Quantity") + 1
                                        partsListTable.Rows(j).Item("Quantity") = "NA"
                                        If asscID.Trim <> "" Then
                                            partsListTable.Rows(i).Item("ItemID") = asscID & MainItem
                                        Else
                                            partsListTable.Rows(i).Item("ItemID") = MainItem
                                        End If
                                        partsListTable.Rows(i).Item("Name") &= ";" & partsListTable.Rows(j).Item("Name")
                                    End If

                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Splits an item number into a base (Part1) and a suffix (Part2) and reports whether both are
    ''' non-blank. When the number contains both "." and "-", it cuts at whichever comes last, and
    ''' the suffix keeps the separator: "A-12.3" gives "A-12" and ".3".
    ''' </summary>
    Private Function isItemIdInOption5Format(ItemNo As String, ByRef Part1 As String, ByRef Part2 As String) As Boolean

        If ItemNo.Contains(".") And ItemNo.Contains("-") Then
            If ItemNo.LastIndexOf(".") > ItemNo.LastIndexOf("-") Then
                Part2 = ItemNo.Substring(ItemNo.LastIndexOf("."))
                Part1 = ItemNo.Substring(0, ItemNo.LastIndexOf("."))
            Else
                Part2 = ItemNo.Substring(ItemNo.LastIndexOf("-"))
                Part1 = ItemNo.Substring(0, ItemNo.LastIndexOf("-"))
            End If
        Else


            ' Otherwise the cut follows the last character that is not a digit. Mid is 1-based
            ' while Substring is 0-based, so Substring(0, ind) keeps that character in the base:
            ' "12A3" gives "12A" and "3".
            Dim position, ind As Short
            ind = 0
            For position = Len(ItemNo) To 1 Step -1
                If IsAlphabet(Mid(ItemNo, position, 1)) = True Then
                    ind = position
                    Exit For
                End If
            Next
            ' No non-digit found, as in "123", or an empty number leaves Part2 blank, so the check
            ' below returns False.
            If ind = 0 Then
                Part1 = ItemNo
                Part2 = ""
            Else

                Part1 = ItemNo.Substring(0, ind)
                Part2 = ItemNo.Substring(ind)
            End If
        End If

        If Trim(Part1) = "" Or Trim(Part2) = "" Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Accepts only a number with exactly one "-" (the dash IDs that NamingFormatOption2 groups),
    ''' returning the trimmed halves: "12-3" gives "12" and "3", while "1-2-3" or a blank input
    ''' return False. "12-" passes with an empty Part2, because only the piece count is checked.
    ''' </summary>
    Private Function isItemNoInNamingFormat2(ItemNo As String, ByRef Part1 As String, ByRef Part2 As String) As Boolean

        isItemNoInNamingFormat2 = False

        If Trim(ItemNo) = "" Then
            Exit Function
        End If

        Dim ItemNumber As Object
        ItemNumber = Split(Trim(ItemNo), "-")

        If UBound(ItemNumber) <> 1 Then
            Exit Function
        Else
            Part1 = Trim(ItemNumber(0))
            Part2 = Trim(ItemNumber(1))
            isItemNoInNamingFormat2 = True
        End If

    End Function

    ''' <summary>
    ''' Same rule as isItemNoInNamingFormat2 but splits on "." (the dot IDs of NamingFormatOption3):
    ''' "12.3" gives "12" and "3", while "1.2.3" returns False.
    ''' </summary>
    Private Function isItemNoInNamingFormat3(ItemNo As String, ByRef Part1 As String, ByRef Part2 As String) As Boolean
        isItemNoInNamingFormat3 = False

        If Trim(ItemNo) = "" Then
            Exit Function
        End If

        Dim ItemNumber As Object
        ItemNumber = Split(Trim(ItemNo), ".")

        If UBound(ItemNumber) <> 1 Then
            Exit Function
        Else
            Part1 = Trim(ItemNumber(0))
            Part2 = Trim(ItemNumber(1))
            isItemNoInNamingFormat3 = True
        End If

    End Function

    ''' <summary>
    ''' Cuts after the last digit, so the base ends in a number and the suffix is the trailing text:
    ''' "12AB" gives "12" and "AB". "AB" (no digit) or "12" (no trailing text) return False.
    ''' </summary>
    Private Function isItemNoInNumberAlphabetForm(ItemNo As String, ByRef Part1 As String, ByRef Part2 As String) As Boolean
        Dim i, ind As Short
        ind = 0

        For i = Len(ItemNo) To 1 Step -1
            If IsNumeric(Mid(ItemNo, i, 1)) = True Then
                ind = i
                Exit For
            End If
        Next

        If ind = 0 Then
            Part1 = ItemNo
            Part2 = ""
        Else
            Part1 = ItemNo.Substring(0, ind)
            Part2 = ItemNo.Substring(ind)
        End If

        If Trim(Part1) = "" Or Trim(Part2) = "" Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' True when no character is numeric. It is called with one character, so a letter, "." or a
    ''' space counts as alphabetic; an empty string also returns True because the loop never runs.
    ''' </summary>
    Private Function IsAlphabet(expression As String) As Boolean
        Dim Index As Short
        For Index = 1 To Len(expression)
            If IsNumeric(Mid(expression, Index, 1)) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Assigns the drawing's "Standard" text style to the data, title and header cell styles, but
    ''' only where a style has no text style yet, so existing choices are kept.
    ''' </summary>
    Private Sub SetTableTextStyle(acDoc As Document, acTrans As Transaction, acTableStyle As TableStyle)

        ' Open the Text Style Table for read
        Dim acTextStyleTbl As TextStyleTable
        acTextStyleTbl = acTrans.GetObject(acDoc.Database.TextStyleTableId, OpenMode.ForRead)
        Dim acObjId As ObjectId
        acObjId = acTextStyleTbl.Item("Standard")

        If acTableStyle.TextStyle("_DATA").IsNull Then
            acTableStyle.SetTextStyle(acObjId, "_DATA")
        End If

        If acTableStyle.TextStyle("_TITLE").IsNull Then
            acTableStyle.SetTextStyle(acObjId, "_TITLE")
        End If

        If acTableStyle.TextStyle("_HEADER").IsNull Then
            acTableStyle.SetTextStyle(acObjId, "_HEADER")
        End If

    End Sub

    ''' <summary>
    ''' Draws the next portion of the grid as a table inside a window the user picks. The style
    ''' "HydrawPartsList" is looked up first, then "HyDraw Parts List", and a new "HydrawPartsList"
    ''' is created when neither exists. Rows are added until the table reaches the window height,
    ''' and UserCancelled is set when either corner prompt is dismissed.
    ''' </summary>
    Private Sub DrawPartsList(ByRef UserCancelled As Boolean)

        Dim setting As New Settings

        setting = ReadData(Application.DocumentManager.MdiActiveDocument)

        ' Any unit other than inches is treated as millimetres for both text height and
        ' DrawingUnit.
        If setting.DrawingUnit = Settings.EnumUnitType.Inches Then
            textHeight = CurrentFormat.TextSizeInch
            DrawingUnit = Settings.EnumDrawingLengthUnit.Inches
        Else
            textHeight = CurrentFormat.TextSizeMM
            DrawingUnit = Settings.EnumDrawingLengthUnit.Millimeter
        End If


        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        ' Ask the user to select the first corner of a window

        Dim ppo As New PromptPointOptions(vbLf + resManager.GetString("SelectAreaToCreatePartsListSpecifyFirstCorner"))

        Dim ppr As PromptPointResult
        ppr = ed.GetPoint(ppo)
        If ppr.Status <> PromptStatus.OK Then
            UserCancelled = True
            Exit Sub
        End If

        Dim corner1 As Point3d = ppr.Value
        ' Ask the user to select the second corner of a window
        Dim pco As PromptCornerOptions = New PromptCornerOptions(vbLf + resManager.GetString("SpecifyOppositeCorner"), corner1)
        ppr = ed.GetCorner(pco)

        If ppr.Status <> PromptStatus.OK Then
            UserCancelled = True
            acedPostCommandPrompt()
            Exit Sub
        End If

        acedPostCommandPrompt()

        Dim corner2 As Point3d = ppr.Value
        ' Only the vertical extent of the window limits the table; its width comes from
        ' oArrayofWidth.
        Dim YSize As Double = Abs(corner1.Y - corner2.Y)
        ' The higher of the two picked points becomes the insertion point, including its X value,
        ' so the table hangs down from the top of the window.
        If corner1.Y < corner2.Y Then
            corner1 = ppr.Value
        End If
        Dim TableName As String = String.Empty


        ' Use a Transaction to perform the necessary work
        Dim db As Database = doc.Database
        ' Every database change below is made in this transaction under a document lock; it is
        ' committed only if no AutoCAD exception occurs.
        Dim tr As Transaction = db.TransactionManager.StartTransaction()
        ' Lock the document while our edits are taking place
        Dim dlock As DocumentLock = doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try

            'Get BlocKTable Object 
            Dim acBlkTbl As BlockTable
            acBlkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)

            Dim acTableStyleDictionary As DBDictionary
            acTableStyleDictionary = tr.GetObject(doc.Database.TableStyleDictionaryId, OpenMode.ForRead)
            Dim CurrentTableStyleId As ObjectId

            ' Create a TableStyle if it does not exist, otherwise
            ' update the TableStyle to the latest property settings.
            Try
                Dim IsSuccessfullyCreated As Boolean = False
                ' If the first name is missing, GetAt throws and the inner Catch falls through to
                ' the second name. If that lookup also throws, the outer Catch creates the style.
                Try
                    CurrentTableStyleId = acTableStyleDictionary.GetAt("HydrawPartsList")
                    Dim acTableStyle As TableStyle
                    acTableStyle = tr.GetObject(CurrentTableStyleId, OpenMode.ForWrite)

                    ' Call method to update table style properties
                    UpdateTableStyleProperties(acTableStyle)

                    SetTableTextStyle(doc, tr, acTableStyle)

                    IsSuccessfullyCreated = True
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    IsSuccessfullyCreated = False
                End Try

                If Not IsSuccessfullyCreated Then
                    CurrentTableStyleId = acTableStyleDictionary.GetAt("HyDraw Parts List")
                    Dim acTableStyle As TableStyle
                    acTableStyle = tr.GetObject(CurrentTableStyleId, OpenMode.ForWrite)

                    ' Call method to update table style properties
                    UpdateTableStyleProperties(acTableStyle)

                    SetTableTextStyle(doc, tr, acTableStyle)

                End If

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' If our TableStyle doesn't exist, then create it
                acTableStyleDictionary.UpgradeOpen()
                ' Create and setup a new TableStyle object called 'HydrawPartsList'
                Dim acTableStyle As TableStyle
                acTableStyle = New TableStyle

                CurrentTableStyleId = acTableStyleDictionary.SetAt("HydrawPartsList", acTableStyle)

                Call UpdateTableStyleProperties(acTableStyle)

                ' Cell margins and the remaining style properties are applied only to a newly
                ' created style; existing styles receive just UpdateTableStyleProperties and the
                ' text styles.
                updatetablecellmargin(acTableStyle)

                SetTableStyleProperties(acTableStyle)

                SetTableTextStyle(doc, tr, acTableStyle)

                tr.AddNewlyCreatedDBObject(acTableStyle, True)
            End Try


            ' Open the Model space block table record for write
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


            ' Create a table object
            Dim Table As New Table

            Table.TableStyle = CurrentTableStyleId
            Table.Position = corner1

            Try
                ' To create the Table header after the table Style Format has been decided
                Table.Cells(0, -1).Style = "_HEADER"
            Catch exp As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(exp.Message)
            End Try

            ' Create a cursor, when the table auto increases in height
            ' to cutt off this datasets that falls outside the AREA
            ' selected by the user
            Dim iostart As Integer
            ' In every heading mode, the last three grid columns are not drawn. Column 0 already
            ' exists in the new table, so only its width is set, while the others are inserted at
            ' their own index.
            If CurrentFormat.Heading = "Above" Then
                ' Insert header
                For icol As Integer = 0 To DataGridPartsList.ColumnCount - 4
                    If icol = 0 Then
                        Table.Columns(icol).Width = oArrayofWidth(icol)
                        Table.Cells(0, icol).TextString = DataGridPartsList.Columns(icol).HeaderText
                    Else
                        Table.InsertColumns(icol, oArrayofWidth(icol), 1)
                        Table.Cells(0, icol).TextString = DataGridPartsList.Columns(icol).HeaderText
                    End If

                    ' Each column is tagged with its grid column name, and each data row with the
                    ' grid row's "Name" value under "Handle" and with "IsChanged" set to "False".
                    Table.Columns(icol).SetCustomData("ColumnName", DataGridPartsList.Columns(icol).Name)

                Next
                ' Insert Data
                iostart = 1

                ' Row 0 is the header, so data rows are inserted from row 1 on.
                For i As Integer = noOfRowsCreated To DataGridPartsList.RowCount - 1
                    Table.GenerateLayout()
                    ' The layout is regenerated before each check, so Table.Height is current.
                    ' Because the check skips the first row, at least one data row is always drawn
                    ' even if the window is shorter than one row.
                    If YSize <= Table.Height And i > noOfRowsCreated Then
                        Exit For
                    End If
                    Table.InsertRows(iostart, 0.25, 1)
                    For icol As Integer = 0 To DataGridPartsList.ColumnCount - 4
                        If Not DataGridPartsList.Rows(i).Cells(icol).Value Is Nothing Then
                            Table.Cells(iostart, icol).TextString = DataGridPartsList.Rows(i).Cells(icol).Value.ToString
                            Table.Cells(iostart, icol).SetCustomData("CellColor", Table.Cells(iostart, icol).ContentColor.ColorIndex)
                        End If
                    Next

                    Table.Rows(iostart).SetCustomData("Handle", DataGridPartsList.Rows(i).Cells("Name").Value.ToString)
                    Table.Rows(iostart).SetCustomData("IsChanged", "False")

                    iostart += 1
                Next

            ElseIf CurrentFormat.Heading = "Below" Then
                ' No Header Row is inserted for the columns in this case

                For icol As Integer = 0 To DataGridPartsList.ColumnCount - 4
                    If icol = 0 Then
                        Table.Columns(icol).Width = oArrayofWidth(icol)
                    Else
                        Table.InsertColumns(icol, oArrayofWidth(icol), 1)
                    End If
                    Table.Columns(icol).SetCustomData("ColumnName", DataGridPartsList.Columns(icol).Name)

                Next
                ' Insert Data
                iostart = 1

                For i As Integer = noOfRowsCreated To DataGridPartsList.RowCount - 1
                    Table.GenerateLayout()
                    If YSize <= Table.Height And i > noOfRowsCreated Then
                        Exit For
                    End If
                    ' Each inserted row lands after the one being filled, so data goes one row
                    ' above it. After n data rows the table has n + 1 rows, and the empty last row
                    ' receives the headers.
                    Table.InsertRows(iostart, 0.25, 1)
                    For icol As Integer = 0 To DataGridPartsList.ColumnCount - 4
                        If Not DataGridPartsList.Rows(i).Cells(icol).Value Is Nothing Then
                            Table.Cells(iostart - 1, icol).TextString = DataGridPartsList.Rows(i).Cells(icol).Value.ToString
                            Table.Cells(iostart - 1, icol).SetCustomData("CellColor", Table.Cells(iostart - 1, icol).ContentColor.ColorIndex)
                        End If
                    Next
                    Table.Rows(iostart - 1).SetCustomData("Handle", DataGridPartsList.Rows(i).Cells("Name").Value.ToString)
                    Table.Rows(iostart - 1).SetCustomData("IsChanged", "False")

                    iostart += 1
                Next
                ' Insert Header
                For icol As Integer = 0 To DataGridPartsList.ColumnCount - 4
                    Table.Cells(Table.Rows.Count - 1, icol).TextString = DataGridPartsList.Columns(icol).HeaderText
                Next

            Else
                ' No Header Row added
                For icol As Integer = 0 To DataGridPartsList.ColumnCount - 4
                    If icol = 0 Then
                        Table.Columns(icol).Width = oArrayofWidth(icol)
                    Else
                        Table.InsertColumns(icol, oArrayofWidth(icol), 1)
                    End If
                    Table.Columns(icol).SetCustomData("ColumnName", DataGridPartsList.Columns(icol).Name)
                Next

                ' Without a header, the table's existing first row takes the first data row, and
                ' new rows are inserted only from the second one on.
                iostart = 0

                For i As Integer = noOfRowsCreated To DataGridPartsList.RowCount - 1
                    Table.GenerateLayout()
                    If YSize <= Table.Height And i > noOfRowsCreated Then
                        Exit For
                    End If

                    If iostart > 0 Then
                        Table.InsertRows(iostart, 0.25, 1)
                    End If

                    For icol As Integer = 0 To DataGridPartsList.ColumnCount - 4
                        If Not DataGridPartsList.Rows(i).Cells(icol).Value Is Nothing Then
                            Table.Cells(iostart, icol).TextString = DataGridPartsList.Rows(i).Cells(icol).Value.ToString
                            Table.Cells(iostart, icol).SetCustomData("CellColor", Table.Cells(iostart, icol).ContentColor.ColorIndex)
                        End If
                    Next
                    Table.Rows(iostart).SetCustomData("Handle", DataGridPartsList.Rows(i).Cells("Name").Value.ToString)
                    Table.Rows(iostart).SetCustomData("IsChanged", "False")

                    iostart += 1
                Next

            End If

            For icol As Integer = 0 To DataGridPartsList.ColumnCount - 4
                Dim i As Integer = 0
                ' Missing keys leave i at 0, and unknown values also fall to left alignment.
                If AlignmentHashTable.Contains("Key" + DataGridPartsList.Columns(icol).Name.ToUpper(resManager.GetEnCurrentCulture)) = True Then
                    i = AlignmentHashTable.Item("Key" + DataGridPartsList.Columns(icol).Name.ToUpper(resManager.GetEnCurrentCulture))
                End If
                Select Case i
                    Case 0 'acLeft
                        Table.Columns(icol).Alignment = CellAlignment.MiddleLeft ' acLeft
                    Case 1 'acCenter
                        Table.Columns(icol).Alignment = CellAlignment.MiddleCenter 'acCenter
                    Case 2 'acRight
                        Table.Columns(icol).Alignment = CellAlignment.MiddleRight 'acRight
                    Case Else
                        Table.Columns(icol).Alignment = CellAlignment.MiddleLeft 'acLeft
                End Select
            Next
            ' With a header row, one row is not data and is left out of the running count: 6 table
            ' rows advance noOfRowsCreated by 5.
            If CurrentFormat.Heading = "Above" Or CurrentFormat.Heading = "Below" Then
                noOfRowsCreated += Table.Rows.Count - 1
            Else
                noOfRowsCreated += Table.Rows.Count
            End If

            SetAllignmentForCell(Table, CurrentFormat.Heading)

            ' The range covers every cell, header included, so all text gets the unit-based
            ' height.
            Dim itableCellRange As CellRange = CellRange.Create(Table, 0, 0, Table.Rows.Count - 1, Table.Columns.Count - 1)
            itableCellRange.TextHeight = textHeight

            Table.GenerateLayout()
            ' Picked points come in user coordinates, and transforming the finished table by the
            ' current UCS places it where the user clicked.
            Table.TransformBy(ed.CurrentUserCoordinateSystem)
            acBlkTblRec.AppendEntity(Table)
            tr.AddNewlyCreatedDBObject(Table, True)

            ' The application name has to be registered in the drawing before XData under it can
            ' be attached to the table.
            RegisterXDataApp(doc, tr, "VESTHyDrawPartsList")
            ' Create a result buffer with the application name and flag
            Dim rbMtxt As New ResultBuffer()
            rbMtxt.Add(New TypedValue(1001, "VESTHyDrawPartsList"))
            rbMtxt.Add(New TypedValue(1040, True)) '1040 = changed to InValid

            Table.XData = rbMtxt

            tr.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
            tr.Abort()
        Finally
            dlock.Dispose()
            tr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Appends an element such as &lt;Row3 Key = "A"&gt;&lt;/Row3&gt; to the XML held in MainStr.
    ''' An empty MainStr starts a new PartsList root with IsUpdated and Rows attributes, while
    ''' otherwise the element is added to the first child node of the loaded document. Any exception
    ''' is swallowed, leaving MainStr as it was.
    ''' </summary>
    Private Sub AddKeyToKeysXML(ByRef MainStr As String, rowIndex As Integer, key As String)
        Dim IsKeyExisiing As Boolean = False
        Dim RowStr As String = String.Empty
        Dim Output As String = String.Empty

        RowStr = "<Row" & rowIndex
        RowStr += " Key = """ & key & """"
        RowStr += "></"
        RowStr += "Row" & rowIndex & ">"

        Dim XMLOutput As Xml.XmlDocument = New XmlDocument()

        Try

            If MainStr = String.Empty Then
                XMLOutput.InnerXml = "<PartsList IsUpdated=""true"" Rows=""""" & ">" & RowStr & "</PartsList>"
            Else
                XMLOutput.LoadXml(MainStr)
                Dim docfrag As Xml.XmlDocumentFragment
                docfrag = XMLOutput.CreateDocumentFragment
                docfrag.InnerXml = RowStr
                ' The fragment lets the row text be parsed and added in one step to the existing
                ' document.
                XMLOutput.ChildNodes(0).AppendChild(docfrag)
            End If

            MainStr = XMLOutput.InnerXml

        Catch ex As Exception
        End Try

    End Sub

End Class
