Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core.Application

Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.DatabaseServicesApplicationExtension

Imports HyDrawCAD_ObjectsManager.HyDrawObjectsManager
Imports HyDrawCAD_DataInterface
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_CommonFunction.CommonFunction
Imports HyDrawControls
Imports HyDrawSystem
Imports VestLocalization
Imports HyDrawCAD2022_Utility.CUtility
Imports HyDrawCAD2022_Utility

Partial Public Class FPartsList
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Numbered from 1, so a zero value matches no member.
    ''' </summary>
    Enum SelectionType
        AllPages = 1
        ActivePage = 2
        ActiveSelection = 3
    End Enum

#Region "Sorting Related Code"
    ''' <summary>
    ''' Returns True when StringToComapre should sort after StringComapreWith. Both strings are
    ''' split by SplitToTextAndNumberPart, and the rule used depends on which leading parts are
    ''' numbers. Text is compared upper-cased, so letter case does not change the order.
    ''' </summary>
    Private Function IsGreaterInPositionBackup(ByVal StringToComapre As String, ByVal StringComapreWith As String) As Boolean
        Dim FirstPartOfStrToBeCompared As String = String.Empty
        Dim SecPartOfStrToBeCompared As String = String.Empty
        Dim FirstPartOfStrToBeComparedWith As String = String.Empty
        Dim SecPartOfStrToBeComparedWith As String = String.Empty
        SplitToTextAndNumberPart(StringToComapre, FirstPartOfStrToBeCompared, SecPartOfStrToBeCompared)
        SplitToTextAndNumberPart(StringComapreWith, FirstPartOfStrToBeComparedWith, SecPartOfStrToBeComparedWith)
        ' Both start with a number, so the numbers decide and the text after them breaks a tie.
        ' "10A" sorts after "9B" because 10 > 9, and "12B" sorts after "12A" because "B" > "A".
        If IsNumeric(FirstPartOfStrToBeCompared) And IsNumeric(FirstPartOfStrToBeComparedWith) Then
            If CType(FirstPartOfStrToBeCompared, Double) > CType(FirstPartOfStrToBeComparedWith, Double) Then
                Return True
            ElseIf CType(FirstPartOfStrToBeCompared, Double) < CType(FirstPartOfStrToBeComparedWith, Double) Then
                Return False
            ElseIf CType(FirstPartOfStrToBeCompared, Double) = CType(FirstPartOfStrToBeComparedWith, Double) Then
                If UCase(SecPartOfStrToBeCompared) > UCase(SecPartOfStrToBeComparedWith) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            ' Both start with text, so the text prefix decides. On equal prefixes the tails are
            ' compared, numerically when both parse, so "P12" sorts after "P3".
            If Not IsNumeric(FirstPartOfStrToBeCompared) And Not IsNumeric(FirstPartOfStrToBeComparedWith) Then
                If UCase(FirstPartOfStrToBeCompared) > UCase(FirstPartOfStrToBeComparedWith) Then
                    Return True
                ElseIf UCase(FirstPartOfStrToBeCompared) < UCase(FirstPartOfStrToBeComparedWith) Then
                    Return False
                ElseIf UCase(FirstPartOfStrToBeCompared) = UCase(FirstPartOfStrToBeComparedWith) Then
                    If IsNumeric(SecPartOfStrToBeCompared) And IsNumeric(SecPartOfStrToBeComparedWith) Then
                        ' Math.Abs matters because a dash-separated ID splits with a signed tail.
                        ' "P-3" gives "P" and "-3", so it ties with "P3" (3 > 3 is False).
                        If Math.Abs(CType(SecPartOfStrToBeCompared, Double)) > Math.Abs(CType(SecPartOfStrToBeComparedWith, Double)) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If UCase(SecPartOfStrToBeCompared) > UCase(SecPartOfStrToBeComparedWith) Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                End If

            Else
                ' One leading part is a number and the other is text, so the whole strings are
                ' compared instead, upper-cased.
                If UCase(StringToComapre) > UCase(StringComapreWith) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Splits an item ID into a leading part and a trailing part, returned through the ByRef
    ''' arguments. Both parts start empty and the input is trimmed, so empty or blank input gives
    ''' two empty strings.
    ''' </summary>
    Public Sub SplitToTextAndNumberPart(ByVal TextToSplit As String, ByRef FirstPart As String, ByRef SecondPart As String)
        FirstPart = ""
        SecondPart = ""
        TextToSplit = Trim(TextToSplit)
        Dim LenOfText As Integer
        LenOfText = Len(TextToSplit)
        ' A fully numeric text goes entirely into FirstPart, e.g. "15" gives "15" and "".
        If IsNumeric(TextToSplit) Then
            FirstPart = TextToSplit
            Exit Sub
        End If

        ' For text starting with a digit, every prefix is tried and the last one that parses as a
        ' Double wins, which is the longest. So "12AB" gives "12" and "AB".
        If IsNumeric(Microsoft.VisualBasic.Left(TextToSplit, 1)) Then
            For i As Integer = 1 To LenOfText
                If IsNumeric(Microsoft.VisualBasic.Left(TextToSplit, i)) Then
                    FirstPart = Microsoft.VisualBasic.Left(TextToSplit, i)
                    SecondPart = Microsoft.VisualBasic.Right(TextToSplit, LenOfText - i)
                End If
            Next
        Else
            ' For text ending with a digit, the longest suffix that parses becomes SecondPart and
            ' the rest becomes FirstPart. "P12" gives "P" and "12"; "P-3" gives "P" and "-3"
            ' because "-3" parses.
            If IsNumeric(Microsoft.VisualBasic.Right(TextToSplit, 1)) Then
                For i As Integer = 1 To LenOfText
                    If IsNumeric(Microsoft.VisualBasic.Right(TextToSplit, i)) Then
                        SecondPart = Microsoft.VisualBasic.Right(TextToSplit, i)
                        FirstPart = Microsoft.VisualBasic.Left(TextToSplit, LenOfText - i)
                    End If
                Next
            Else
                ' With no digit at either end, only the first two characters are kept, one per
                ' part. "ABC" gives "A" and "B", and the rest takes no part in comparisons.
                Dim Chars As Char() = TextToSplit.ToCharArray
                FirstPart = Microsoft.VisualBasic.Left(TextToSplit, 1)
                If LenOfText > 1 Then
                    SecondPart = Chars(1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' As a member of the form, this overload is what every IsNumeric call in the class reaches. It
    ''' is Double.TryParse with the current culture, so decimal separators and sign rules follow the
    ''' user's regional settings. A Nothing value yields False, and rslt receives the parsed number
    ''' for callers such as CellEndEdit.
    ''' </summary>
    Private Function IsNumeric(ByVal Val As String,
                               Optional ByRef rslt As Double = 0) As Boolean

        Try
            If Double.TryParse(Val, rslt) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Function

    ''' <summary>
    ''' Sorts the grid in place by the item ID in column 0 with an exchange sort. Each position is
    ''' compared against every later row and swapped whenever IsItemIDGreaterInPosition reports the
    ''' earlier one greater. Each pass therefore leaves the smallest remaining ID in place, and the
    ''' cost grows with the square of the row count.
    ''' </summary>
    Public Sub SortRowsItemIDAscending()
        Dim RowIndex As Integer
        Dim MaxRowIndex As Integer
        Dim MaxRowIndex2 As Integer

        MaxRowIndex = DataGridPartsList.RowCount
        For RowIndex = 0 To MaxRowIndex - 1
            ' Example with IDs 3, 1, 2: position 0 swaps 3 with 1, giving 1, 3, 2. Position 1 then
            ' swaps 3 with 2, giving 1, 2, 3.
            For MaxRowIndex2 = RowIndex + 1 To MaxRowIndex - 1
                Dim str1 As String
                Dim str2 As String
                ' A cell with no value throws on ToString. The catch turns it into an empty
                ' string, so the row still takes part in the comparison.
                Try
                    str1 = DataGridPartsList.Rows(RowIndex).Cells(0).Value.ToString
                Catch ex As Exception
                    str1 = String.Empty
                End Try
                Try
                    str2 = DataGridPartsList.Rows(MaxRowIndex2).Cells(0).Value.ToString
                Catch ex As Exception
                    str2 = String.Empty
                End Try
                If IsItemIDGreaterInPosition(str1, str2) Then 'if string is not in order
                    Dim ValueToSwap As String = String.Empty
                    Dim BooReadOnlyStatus As Boolean = False
                    ' The swap moves only cell values, column by column. Row and cell Tag marks
                    ' and styles stay at their grid positions. The earlier row's values become
                    ' strings, with Nothing stored as an empty string.
                    For j = 0 To DataGridPartsList.Columns.Count - 1
                        If DataGridPartsList.Rows(RowIndex).Cells(j).Value IsNot Nothing Then
                            ValueToSwap = DataGridPartsList.Rows(RowIndex).Cells(j).Value.ToString
                            BooReadOnlyStatus = DataGridPartsList.Rows(RowIndex).Cells(j).ReadOnly
                        Else
                            ValueToSwap = String.Empty
                            BooReadOnlyStatus = True
                        End If
                        DataGridPartsList.Rows(RowIndex).Cells(j).Value = DataGridPartsList.Rows(MaxRowIndex2).Cells(j).Value
                        DataGridPartsList.Rows(MaxRowIndex2).Cells(j).Value = ValueToSwap
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Applies only when assembly IDs are displayed and one is given. Removes the assembly ID from
    ''' each ByRef string that starts with it, so only the remainder is compared: with "A1", "A1.3"
    ''' becomes ".3". Replace removes every occurrence, not only the leading one.
    ''' </summary>
    Private Sub IsAssemblyIDUsed(ByVal AssemblyID As String, ByRef StringToComapre As String, ByRef StringComapreWith As String)
        If oSettings.DisplayAssemblyID = True Then
            If AssemblyID <> String.Empty Then
                Dim ItemIDSep As String = "."
                If oSettings.ItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.Dash Then ItemIDSep = "-"
                If StringToComapre.StartsWith(AssemblyID) Then
                    StringToComapre = StringToComapre.Replace(AssemblyID, "")
                End If
                If StringComapreWith.StartsWith(AssemblyID) Then
                    StringComapreWith = StringComapreWith.Replace(AssemblyID, "")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same exchange sort as SortRowsItemIDAscending with the test inverted. Rows are swapped
    ''' whenever IsItemIDGreaterInPosition returns False for the pair, which pulls the largest
    ''' remaining ID into each position.
    ''' </summary>
    Public Sub SortRowsItemIDDescending()
        Dim RowIndex As Integer
        Dim MaxRowIndex As Integer
        Dim MaxRowIndex2 As Integer
        MaxRowIndex = DataGridPartsList.RowCount
        For RowIndex = 0 To MaxRowIndex - 1
            For MaxRowIndex2 = RowIndex + 1 To MaxRowIndex - 1
                Dim str1 As String
                Dim str2 As String
                Try
                    str1 = DataGridPartsList.Rows(RowIndex).Cells(0).Value.ToString
                Catch ex As Exception
                    str1 = String.Empty
                End Try
                Try
                    str2 = DataGridPartsList.Rows(MaxRowIndex2).Cells(0).Value.ToString
                Catch ex As Exception
                    str2 = String.Empty
                End Try
                If IsItemIDGreaterInPosition(str1, str2) = False Then 'if string is not in order
                    Dim ValueToSwap As String = String.Empty
                    For j = 0 To DataGridPartsList.Columns.Count - 1
                        If DataGridPartsList.Rows(RowIndex).Cells(j).Value IsNot Nothing Then
                            ValueToSwap = DataGridPartsList.Rows(RowIndex).Cells(j).Value.ToString
                        Else
                            ValueToSwap = String.Empty
                        End If
                        DataGridPartsList.Rows(RowIndex).Cells(j).Value = DataGridPartsList.Rows(MaxRowIndex2).Cells(j).Value
                        DataGridPartsList.Rows(MaxRowIndex2).Cells(j).Value = ValueToSwap
                    Next
                End If
            Next
        Next
    End Sub
#End Region


    Private Sub DataGridPartsList_Sorted(sender As Object, e As EventArgs) Handles DataGridPartsList.Sorted


    End Sub

    ''' <summary>
    ''' Disposing the form closes it and releases its controls, so this instance cannot be shown
    ''' again.
    ''' </summary>
    Private Sub buttCancelCreate_Click(sender As Object, e As EventArgs) Handles buttCancelCreate.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' One handler serves all four check boxes, so the state is recomputed from scratch each time.
    ''' Hoses depend on components: clearing components also clears and disables hoses. That Checked
    ''' change raises this handler again, which recomputes the same state.
    ''' </summary>
    Private Sub chkCompAccessories_CheckedChanged(sender As Object, e As EventArgs) Handles chkSystemAccessories.CheckedChanged, chkComponents.CheckedChanged, chkCompAccessories.CheckedChanged, ChkHoses.CheckedChanged
        ' Next starts disabled and is enabled by components, component accessories or system
        ' accessories. Hoses alone never enable it, since hoses require components.
        ButtNext.Enabled = False
        If chkCompAccessories.Checked = True Then ButtNext.Enabled = True
        If chkComponents.Checked = True Then
            ButtNext.Enabled = True
            ChkHoses.Enabled = True
        Else
            ChkHoses.Checked = False
            ChkHoses.Enabled = False
        End If
        If chkSystemAccessories.Checked = True Then ButtNext.Enabled = True
    End Sub

    ''' <summary>
    ''' The checked option gets a highlight colour. When it is unchecked, the system control colour
    ''' and the visual-style background are restored. RadActivePage_CheckedChanged does the same for
    ''' the other button.
    ''' </summary>
    Private Sub RadSelect_CheckedChanged(sender As Object, e As EventArgs) Handles RadSelect.CheckedChanged
        If RadSelect.Checked = True Then
            RadSelect.BackColor = System.Drawing.ColorTranslator.FromOle(6936057)
        Else
            RadSelect.BackColor = System.Drawing.SystemColors.Control
            RadSelect.UseVisualStyleBackColor = True
        End If
    End Sub
    Private Sub RadActivePage_CheckedChanged(sender As Object, e As EventArgs) Handles RadActivePage.CheckedChanged
        If RadActivePage.Checked = True Then
            RadActivePage.BackColor = System.Drawing.ColorTranslator.FromOle(6936057)
        Else
            RadActivePage.BackColor = System.Drawing.SystemColors.Control
            RadActivePage.UseVisualStyleBackColor = True
        End If
    End Sub

    Private Sub FPartsList_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Finds the format whose trimmed name equals the combo text, taking the first match. Grouping
    ''' of identical parts is then offered only when that format has a Quantity column.
    ''' </summary>
    Private Sub cmbFormats_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFormats.SelectedIndexChanged
        Dim selectedFormat As String
        Dim ListCount As Integer
        Dim IsIdentical As Boolean
        selectedFormat = cmbFormats.Text

        ListCount = oPartsList.Lists("PartsList").Format.Length
        For i As Integer = 0 To ListCount - 1
            If oPartsList.Lists("PartsList").Format(i).Name.Trim = selectedFormat.Trim Then
                selectedColumns = oPartsList.Lists("PartsList").Format(i).Columns
                Exit For
            End If
        Next
        ' The fallback to the first format applies only while selectedColumns has never been set.
        ' Otherwise the previous format's columns stay in use.
        If selectedColumns Is Nothing Then selectedColumns = oPartsList.Lists("PartsList").Format(0).Columns
        IsIdentical = False
        For i As Integer = 0 To selectedColumns.Length - 1
            ' In Visual Basic a Nothing string compares equal to String.Empty, so columns without
            ' an internal name are skipped here without a null error.
            If selectedColumns(i).InternalName <> String.Empty Then
                If selectedColumns(i).InternalName.ToUpperInvariant = "QUANTITY" Then
                    IsIdentical = True
                End If
            End If
        Next
        ' Example: columns ItemID, Name, quantity give a checked, enabled box, since the match
        ' ignores case. A format without such a column forces grouping off and locks the box.
        If IsIdentical = True Then
            Me.ChkGroupIdentical.Checked = True
            Me.ChkGroupIdentical.Enabled = True
        Else
            Me.ChkGroupIdentical.Checked = False
            Me.ChkGroupIdentical.Enabled = False
        End If

    End Sub

    Private Sub BtnUpdate_Click(sender As Object, e As EventArgs) Handles BtnUpdate.Click
        ' UpdateDrawing runs only on an explicit Yes. Any other answer leaves the drawing
        ' untouched and the edit marks in place.
        If MsgBox(resManager.GetString("AreYouSureYouWantToUpdateTheChangesInTheDrawing"), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then UpdateDrawing()
    End Sub

    ''' <summary>
    ''' Marks the row and the cell with Tag = 1; these marks are the only way UpdateDrawing knows
    ''' what to write back. The cell is also recoloured so edited values stay visible.
    ''' </summary>
    Private Sub DataGridPartsList_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridPartsList.CellBeginEdit
        BtnUpdate.Enabled = True
        DataGridPartsList.Rows(e.RowIndex).Tag = 1
        DataGridPartsList.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag = 1
        DataGridPartsList.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.ForeColor = Color.BlueViolet
        If DataGridPartsList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value <> Nothing Then
            ' Applies to type 2 columns (those CellEndEdit checks as positive numbers) when units
            ' are shown in cells. Only the text before the first space is kept, so the user edits
            ' the bare number: "25 (mm)" becomes "25". AppendUnit restores the suffix after a
            ' valid edit.
            If PropDataType(DataGridPartsList.Columns(e.ColumnIndex).Name) = 2 Then
                If CurrentFormat.HeaderUnit = False Then
                    Dim TempWthType() As String = DataGridPartsList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString.Split(" "c)
                    DataGridPartsList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = TempWthType(0)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes every marked cell back to the drawing under one document lock and one transaction. It
    ''' then refreshes the system and the parts list table for the touched objects before
    ''' committing. A host error rolls all of it back and is shown.
    ''' </summary>
    Private Sub UpdateDrawing()
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim tempIndex As Integer
        Dim ColIndex As Integer
        ' Database writes need this document lock when they run outside a command context. The
        ' Using block releases it on every exit path.
        Using docLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = doc.Database.TransactionManager.StartTransaction
                Try
                    'lets checks which rows have to be updated
                    Dim ObjIdColl As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
                    For ListIndex As Integer = 0 To DataGridPartsList.Rows.Count - 1
                        If DataGridPartsList.Rows(ListIndex).Tag = 1 Then
                            ' The Name cell holds one or more keys separated by ";". Each key is
                            ' upper-cased, stripped of "KEY" and split on "_". For example,
                            ' "KEY1234_COMP" yields handle text "1234" and component type "COMP".
                            Dim TempStr() As String = DataGridPartsList.Rows(ListIndex).Cells("Name").Value.ToString.ToUpperInvariant.Split(";"c)
                            For indexer As Integer = 0 To TempStr.Length - 1
                                Dim Token As String = TempStr(indexer).Replace("KEY", "")
                                Dim tempKey() As String = Token.Split("_"c)
                                Dim sHandle As String = tempKey(0)
                                Dim ComponentType As String = tempKey(1)
                                Dim oSymbolId As ObjectId = ObjectId.Null
                                Dim MainObj As Entity = Nothing
                                If sHandle.Trim <> "" Then
                                    ' The handle text is read with CLng and looked up without
                                    ' asking for a new id to be created. The entity is opened,
                                    ' read-only, only when the id is not null.
                                    oSymbolId = doc.Database.GetObjectId(False, New Handle(CLng(sHandle)), tempIndex)
                                    If oSymbolId.IsNull = False Then MainObj = tr.GetObject(oSymbolId, OpenMode.ForRead)
                                End If
                                ' The loop stops before the last two grid columns, so they are
                                ' never written back. ItemID and Quantity are skipped as well.
                                For colIndexer As Integer = 0 To DataGridPartsList.Columns.Count - 3
                                    If DataGridPartsList.Columns(colIndexer).Name.ToUpperInvariant <> "ITEMID" And DataGridPartsList.Columns(colIndexer).Name.ToUpperInvariant <> "QUANTITY" Then
                                        ' Only cells tagged by CellBeginEdit are written.
                                        ' Untouched cells in the same row are left alone.
                                        If DataGridPartsList.Rows(ListIndex).Cells(colIndexer).Tag = 1 Then
                                            ColIndex = colIndexer
                                            If DataGridPartsList.Rows(ListIndex).Cells(colIndexer).Value IsNot Nothing Then
                                                Dim Value As String
                                                ' When units are shown in cells, type 2 values lose
                                                ' their " (unit)" suffix here so only the number
                                                ' reaches the drawing. Other types, and formats with
                                                ' units in the header, are sent as displayed.
                                                If CurrentFormat.HeaderUnit = False Then
                                                    If PropDataType(DataGridPartsList.Columns(colIndexer).Name) = 2 Then
                                                        Value = DataGridPartsList.Rows(ListIndex).Cells(colIndexer).Value.ToString.Split(" "c)(0)
                                                    Else
                                                        Value = DataGridPartsList.Rows(ListIndex).Cells(colIndexer).Value
                                                    End If
                                                Else
                                                    Value = DataGridPartsList.Rows(ListIndex).Cells(colIndexer).Value
                                                End If

                                                ' Blank values are skipped, so clearing a cell never
                                                ' clears the property in the drawing.
                                                If Value.Trim <> "" Then
                                                    Dim oSpec As New PropertySpec
                                                    oSpec.InternalName = DataGridPartsList.Columns(colIndexer).Name
                                                    oSpec.Name = DataGridPartsList.Columns(colIndexer).HeaderText.ToString
                                                    oSpec.Value = Value
                                                    ' The component type picks the target. Component
                                                    ' keys update the entity itself, through the
                                                    ' envelope routines or otherwise through the named
                                                    ' "DesignData" or "ModelData" set. Accessory keys go
                                                    ' to accessory storage.
                                                    If ComponentType.ToUpperInvariant.Contains("COMP") Then
                                                        If MainObj IsNot Nothing Then
                                                            If oSymbolProperty.IsEnvelope(MainObj) = True Then
                                                                If oSpec.DesignProperty = True Then
                                                                    oSymbolProperty.UpadateDesignPropertyValue(MainObj, oSpec)
                                                                Else
                                                                    oSymbolProperty.UpadateModelPropertyValue(MainObj, oSpec)
                                                                End If
                                                            Else
                                                                If oSpec.DesignProperty = True Then
                                                                    oSymbolProperty.UpadatePropertyValueByInternalName(MainObj, oSpec, "DesignData")
                                                                Else
                                                                    oSymbolProperty.UpadatePropertyValueByInternalName(MainObj, oSpec, "ModelData")
                                                                End If
                                                            End If
                                                        End If
                                                    ElseIf ComponentType.ToUpperInvariant.Contains("SYSACCESSORYID") Then
                                                        ' SYSACCESSORYID must be tested before ACCESSORYID,
                                                        ' which it contains; reversed, system accessories
                                                        ' would be saved as entity accessories. Replace
                                                        ' drops every "SYS", so SaveSystemAccessory receives
                                                        ' the ACCESSORYID form.
                                                        ComponentType = ComponentType.Replace("SYS", "")
                                                        oSymbolProperty.SaveSystemAccessory(ComponentType, oSpec)
                                                    ElseIf ComponentType.ToUpperInvariant.Contains("ACCESSORYID") Then
                                                        If MainObj IsNot Nothing Then
                                                            ' Entity accessories need the owning entity, so keys
                                                            ' whose handle gave no entity are skipped.
                                                            oSymbolProperty.SaveAccessoryProperty(MainObj, ComponentType, oSpec)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                ' Each touched object is collected once for the refresh calls
                                ' below, however many keys or cells referred to it.
                                If oSymbolId.IsNull = False Then
                                    If ObjIdColl.Contains(oSymbolId) = False Then ObjIdColl.Add(oSymbolId)
                                End If
                            Next
                            ' ColIndex holds the last tagged column written in this row, and only
                            ' that cell's mark is cleared here. The row mark, which gates the next
                            ' update, is always cleared.
                            DataGridPartsList.Rows(ListIndex).Cells(ColIndex).Tag = 0
                            DataGridPartsList.Rows(ListIndex).Tag = 0
                        End If
                    Next
                    ' The refreshes run before Commit with the transaction still open. They also
                    ' run when no object was collected.
                    UpdateActiveHyDrawSystem(ObjIdColl, True)
                    UpdatePartListTableforActiveSystem(ObjIdColl, True)
                    tr.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    tr.Abort()
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Looks up a column's data type by internal name. It first asks whether the name is a design
    ''' property, then uses the matching lookup. A new ComponentData is created and disposed on each
    ''' call, and the call runs for edited cells on both begin and end of an edit.
    ''' </summary>
    Private Function PropDataType(ByVal oHeaderText As String) As Integer
        Dim RetDataType As Integer = 0
        Dim CompData = New HyDrawCAD_DataInterface.ComponentData()
        If CompData.IsDesignProperty(oHeaderText) = False Then
            RetDataType = CompData.GetPropertyDataTypeID(oHeaderText)
        Else
            RetDataType = CompData.GetDesignPropertyDataTypeID(oHeaderText)
        End If
        CompData.Dispose()
        CompData = Nothing
        Return RetDataType
    End Function

    ''' <summary>
    ''' Rewrites a cell with a unit suffix taken from the column Tag. With units in cells and a Tag
    ''' holding text, " 25 " with Tag "mm" becomes "25 (mm)", or "25 (MM)" for an upper-case format.
    ''' A Tag of Nothing or "" fails both comparisons, so the value is then only trimmed.
    ''' CellBeginEdit splits at the first space to reverse this.
    ''' </summary>
    Sub AppendUnit(ByVal columnIndex As Integer, ByVal rowIndex As Integer)
        If CurrentFormat.HeaderUnit = False And (DataGridPartsList.Columns(columnIndex).Tag <> Nothing Or DataGridPartsList.Columns(columnIndex).Tag <> String.Empty) Then
            If CurrentFormat.UpperCase Then
                DataGridPartsList.Rows(rowIndex).Cells(columnIndex).Value = DataGridPartsList.Rows(rowIndex).Cells(columnIndex).Value.ToString.Trim + " (" + DataGridPartsList.Columns(columnIndex).Tag.ToString.ToUpperInvariant + ")"
            Else
                DataGridPartsList.Rows(rowIndex).Cells(columnIndex).Value = DataGridPartsList.Rows(rowIndex).Cells(columnIndex).Value.ToString.Trim + " (" & DataGridPartsList.Columns(columnIndex).Tag & ")"
            End If
        Else
            DataGridPartsList.Rows(rowIndex).Cells(columnIndex).Value = DataGridPartsList.Rows(rowIndex).Cells(columnIndex).Value.ToString.Trim
        End If
    End Sub

    ''' <summary>
    ''' Validates a finished edit by column data type: type 2 needs a number greater than zero, and
    ''' type 4 needs YES or NO. A rejected value is cleared after a message, while the row and cell
    ''' keep their edit marks.
    ''' </summary>
    Private Sub DataGridPartsList_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridPartsList.CellEndEdit
        Dim ColName As String = DataGridPartsList.Columns(e.ColumnIndex).Name
        Dim rslt As Double
        If PropDataType(ColName) = 2 Then
            ' "25" passes with rslt 25 and gets its unit. "0" and "-5" parse but fail the > 0
            ' test, and text such as "abc" fails parsing.
            If IsNumeric(DataGridPartsList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value, rslt) = False Then
                MsgBox(resManager.GetString("EnterNumericValue"), MsgBoxStyle.OkOnly, Me.Text)
                DataGridPartsList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
            Else
                If rslt > 0 Then
                    AppendUnit(e.ColumnIndex, e.RowIndex)
                Else
                    MsgBox(resManager.GetString("ValueShouldBeGreaterThanZero"))
                    DataGridPartsList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
                End If
            End If
        ElseIf PropDataType(ColName) = 4 Then
            ' The check trims and ignores case, so " yes " passes while "True" or "1" are
            ' rejected.
            If IsBoolean(DataGridPartsList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) = False Then
                MsgBox(resManager.GetString("EnterBooleanValue"), MsgBoxStyle.OkOnly, Me.Text)
                DataGridPartsList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing and an empty string both return False, since Visual Basic treats them as equal in
    ''' the first test.
    ''' </summary>
    Private Function IsBoolean(ByVal value As String) As Boolean
        If value = Nothing Then
            Return False
        Else
            If value.Trim.ToUpperInvariant = "YES" Or value.Trim.ToUpperInvariant = "NO" Then
                Return True
            Else
                Return False
            End If
        End If

    End Function

End Class
