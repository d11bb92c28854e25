Imports Autodesk.AutoCAD.Ribbon
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.PlottingServices
Imports HyDrawSystem
Imports Autodesk.AutoCAD.Colors
Imports System.Linq
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_Connections
Imports Autodesk.AutoCAD.LayerManager

Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication
#Region "UpdateHoseListTableForErased"
    ''' <summary>
    ''' Upon mouse down after Erase command is used, this will turn text red for bill of material items marked for erasure and have no actual objects exist in the drawing.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub UpdateHoseListTableForErased()
        ' Works only on the active document. The filter matches any entity that carries xdata
        ' registered under "VESTHyDrawHoseList", so the type check below still has to skip matches
        ' that are not tables.
        Dim oDocument As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        'Get all Tables in drawing
        Dim sfilList(0) As TypedValue
        ' A single DxfCode.ExtendedDataRegAppName entry matches by application name alone. The
        ' content of the xdata plays no part in the selection.
        sfilList.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawHoseList"), 0) 'Limit to just "VESTHyDrawHoseList" xdata tables
        Dim selFilter As New SelectionFilter(sfilList)
        ' SelectAll scans the whole drawing without prompting the user. When nothing matches, the
        ' status is not OK and the method returns without starting a transaction.
        Dim result As PromptSelectionResult = oDocument.Editor.SelectAll(selFilter)
        Dim selSet As SelectionSet = result.Value
        Dim oIDs() As ObjectId

        ' Only a successful selection is processed, so a drawing with no hose list tables is a
        ' no-op.
        If result.Status = PromptStatus.OK Then
            selSet = result.Value
            If Not selSet Is Nothing Then
                ' One transaction covers every table. Any exception that reaches the outer Catch
                ' aborts it and discards the row marks and colour changes made earlier in this
                ' call.
                Using tr As Transaction = oDocument.Database.TransactionManager.StartTransaction()
                    Try
                        'get handles of tables in drawing
                        oIDs = selSet.GetObjectIds()
                        For Each oId As ObjectId In oIDs
                            ' Each table is opened for read first. It is upgraded to write only
                            ' when a row is found with at least one erased object, so tables with
                            ' nothing erased are never written.
                            Dim oEntity As Entity = tr.GetObject(oId, OpenMode.ForRead)
                            If TypeOf (oEntity) Is Table Then 'Verify if it's a Table object
                                Dim oTable As Table = oEntity

                                Dim oHandleList As String = ""
                                Dim oHoseListRowIndex As Integer
                                ' Every row is visited, including rows with no "Handle" custom
                                ' data; those rows are filtered out by IsOk below.
                                For oHoseListRowIndex = 0 To oTable.Rows.Count - 1
                                    Dim IsOk As Boolean = True
                                    Try
                                        ' The row's "Handle" custom data lists the drawing objects
                                        ' the row counts. If the row lacks that data, or the cast
                                        ' or lookup fails, the exception clears IsOk and the row
                                        ' is skipped.
                                        oHandleList = oTable.Rows(oHoseListRowIndex).GetCustomData("Handle")
                                    Catch ex As System.Exception
                                        IsOk = False
                                    End Try
                                    If IsOk Then
                                        'read handle list and count number of deleted items for this row
                                        Dim oDeletedItemsCounter As Integer = 0
                                        ' Entries are separated by ";". For example,
                                        ' "KEY4518;KEY4519" gives two entries, while an empty
                                        ' string gives one empty entry that can never be counted
                                        ' as erased.
                                        Dim oHList() As String = oHandleList.Split(";")
                                        Dim ih As Integer
                                        For ih = 0 To oHList.Length - 1
                                            ' Upper-casing before the Replace makes the prefix
                                            ' case-insensitive, so "key4518" and "KEY4518" both
                                            ' become "4518".
                                            Dim oCleanHandle As String = oHList(ih).ToUpperInvariant.Replace("KEY", "")
                                            Try
                                                ' CType turns the cleaned text into a Long, so
                                                ' "4518" becomes Handle(4518). A text that does not
                                                ' convert, or a handle that cannot be looked up,
                                                ' throws inside the Try. That entry is then silently
                                                ' counted as not erased.
                                                If oDocument.Database.GetObjectId(False, New Handle(CType(oCleanHandle, Long)), Nothing).IsErased Then
                                                    oDeletedItemsCounter = oDeletedItemsCounter + 1
                                                End If
                                            Catch
                                            End Try
                                        Next

                                        'If row has 1 or more deleted items, turn text red
                                        If oDeletedItemsCounter > 0 Then
                                            ' The table is switched to write only at this point,
                                            ' after a row is known to contain erased items.
                                            oTable.UpgradeOpen()
                                            ' "IsErased" on the row is the same key
                                            ' UpdateConnectorListTable reads. That method skips
                                            ' rows carrying "True", so erased rows are no longer
                                            ' updated from symbol changes.
                                            oTable.Rows(oHoseListRowIndex).SetCustomData("IsErased", "True")
                                            ' The result depends on how many entries are erased.
                                            ' With 3 handles and all 3 erased, every non-empty
                                            ' cell is recoloured; with only 1 erased, just the
                                            ' quantity cell is.
                                            If oDeletedItemsCounter = oHList.Length Then
                                                'If ALL IDs have been erased, then the whole row should be turned red
                                                For jh As Integer = 0 To oTable.Columns.Count - 1
                                                    ' Cells with no value are left alone. The others are
                                                    ' assumed to have at least one content item at index
                                                    ' 0.
                                                    If Not oTable.Cells(oHoseListRowIndex, jh).Value Is Nothing Then
                                                        Dim oCellContent As CellContent = oTable.Cells(oHoseListRowIndex, jh).Contents(0)
                                                        Try
                                                            'Save cell color
                                                            If Not oCellContent.ContentColor = If(oTable.Cells(0, 0).Contents(0).ContentColor = Color.FromColor(System.Drawing.Color.Red), Color.FromColor(System.Drawing.Color.White), Color.FromColor(System.Drawing.Color.Red)) Then TryCast(oTable.Cells(oHoseListRowIndex, jh), CellRange).SetCustomData("CellColor", oCellContent.ContentColor.ColorIndex)
                                                            'Toggle red and white text
                                                            If (oTable.Cells(0, 0).Contents(0).ContentColor = Color.FromColor(System.Drawing.Color.Red)) Then
                                                                ' Any exception while saving or setting the colour
                                                                ' is swallowed, which leaves that single cell
                                                                ' unchanged.
                                                                oCellContent.ContentColor = Color.FromColor(System.Drawing.Color.White)
                                                            Else
                                                                oCellContent.ContentColor = Color.FromColor(System.Drawing.Color.Red)
                                                            End If

                                                        Catch ex As System.Exception
                                                        End Try
                                                    End If
                                                Next
                                            Else
                                                'If only SOME IDs are erased, then only the QTY cell should be turned red
                                                For jh As Integer = 0 To oTable.Columns.Count - 1
                                                    ' Columns are identified by their "ColumnName"
                                                    ' custom data rather than their position. A column
                                                    ' without it throws, clears IsOk2 and is skipped.
                                                    Dim IsOk2 As Boolean = True
                                                    Dim oColumnName As String
                                                    Try
                                                        oColumnName = oTable.Columns(jh).GetCustomData("ColumnName")
                                                    Catch ex As System.Exception
                                                        IsOk2 = False
                                                    End Try
                                                    If IsOk2 Then
                                                        ' The quantity column is matched case-insensitively
                                                        ' against "QTY" or "QUANTITY".
                                                        If oColumnName.ToUpperInvariant = "QTY" Or _
                                                            oColumnName.ToUpperInvariant = "QUANTITY" Then
                                                            ' Only the first quantity column that recolours
                                                            ' without error is changed. The Exit For below sits
                                                            ' inside the Try, so a failing column lets the
                                                            ' search continue to the next one.
                                                            Dim oCellContent As CellContent = oTable.Cells(oHoseListRowIndex, jh).Contents(0)
                                                            Try
                                                                'Save cell color
                                                                If Not oCellContent.ContentColor = If(oTable.Cells(0, 0).Contents(0).ContentColor = Color.FromColor(System.Drawing.Color.Red), Color.FromColor(System.Drawing.Color.White), Color.FromColor(System.Drawing.Color.Red)) Then TryCast(oTable.Cells(oHoseListRowIndex, jh), CellRange).SetCustomData("CellColor", oCellContent.ContentColor.ColorIndex)
                                                                'Toggle red and white text
                                                                If (oTable.Cells(0, 0).Contents(0).ContentColor = Color.FromColor(System.Drawing.Color.Red)) Then
                                                                    oCellContent.ContentColor = Color.FromColor(System.Drawing.Color.White)
                                                                Else
                                                                    oCellContent.ContentColor = Color.FromColor(System.Drawing.Color.Red)
                                                                End If
                                                                'Done with qty column
                                                                Exit For
                                                            Catch ex As System.Exception
                                                            End Try
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If

                                Next oHoseListRowIndex
                            End If
                        Next oId

                        ' The transaction is committed even when nothing was upgraded; in that
                        ' case it has only read the tables.
                        tr.Commit()
                    Catch
                        ' The bare Catch aborts all changes from this call and swallows the
                        ' exception, so the caller gets no error.
                        tr.Abort()
                    End Try
                End Using
            End If
        End If
    End Sub
#End Region

#Region "UpdateConnectorListTable"
    ''' <summary>
    ''' Updates the connector list tables for a changed symbol property
    ''' </summary>
    ''' <param name="oSymbolHandle">Handle of the source symbol to update</param>
    ''' <param name="oProp">The changed property</param>
    ''' <param name="ItemChanged">Name of the changed item; SYS items are updated by their property column</param>
    ''' <remarks></remarks>
    Private Shared Sub UpdateConnectorListTable(ByVal oSymbolHandle As String, ByVal oProp As PropertySpec, ByVal ItemChanged As String)
        Dim objDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' oInsSymbol is used only to fetch the wrapping block's assembly ID in the ITEMID path.
        Dim oInsSymbol As New SymbolProperty(objDoc)
        drgSettings = CUtility.ReadData(objDoc)

        'Get all Tables in drawing
        Dim sfilList(0) As TypedValue
        ' The selection works the same way as in UpdateHoseListTableForErased but uses the
        ' "VESTHyDrawConnectorList" application name. That name is also written back as the tag at
        ' the end, so tagged tables keep matching this filter.
        sfilList.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawConnectorList"), 0) 'Limit to just "VESTHyDrawConnectorList" xdata tables
        Dim selFilter As New SelectionFilter(sfilList)
        Dim result As PromptSelectionResult = objDoc.Editor.SelectAll(selFilter)
        Dim selSet As SelectionSet = result.Value
        Dim oIDs() As ObjectId


        If result.Status = PromptStatus.OK Then 'if tables are selected
            selSet = result.Value
            If Not selSet Is Nothing Then
                ' The transaction is not in a Using block; it and the lock are released explicitly
                ' in the outer Finally, with the transaction disposed first.
                Dim tr As Transaction = objDoc.Database.TransactionManager.StartTransaction()
                ' A ProtectedAutoWrite lock allows the tables to be modified when this runs
                ' outside a command, such as from a property change handler.
                Dim lock As DocumentLock = objDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Try
                    Try
                        'get handles of tables in drawing
                        oIDs = selSet.GetObjectIds()
                        For Each oId As ObjectId In oIDs
                            Dim oEntity As Entity = tr.GetObject(oId, OpenMode.ForRead)
                            If TypeOf (oEntity) Is Table Then 'Verify if it's a Table object
                                Dim oTable As Table = oEntity
                                ' Every matching table is opened for write up front, whether or
                                ' not a row ends up changing.
                                oTable.UpgradeOpen()

                                Dim oPos As Integer
                                Dim IsFound As Boolean = False
                                'get index row from Dictionary if a row with matching ObjectID already defined UserData
                                'item in UserData would look like this: cas1.32168-handlevalue=3
                                'this means the handle of ObjectId that was used to identify the row index (3 in this case) in the Table is cad1.32168-handlevalue
                                Try
                                    ' The cache key is the symbol handle text followed directly by
                                    ' the table handle value. For example, "4518" and 2301 give
                                    ' "45182301". The stored value is the row index last updated
                                    ' for that symbol in that table. UserData returns Nothing for
                                    ' a missing key, which leads to a full scan.
                                    If objDoc.UserData(oSymbolHandle & oTable.Handle.Value.ToString) Is Nothing Then
                                        oPos = -1
                                    Else
                                        ' The stored Object is converted to Integer. Any failure
                                        ' falls to the Catch and also forces a full scan.
                                        oPos = objDoc.UserData(oSymbolHandle & oTable.Handle.Value.ToString)
                                    End If
                                Catch ex As System.Exception
                                    ' oPos = -1 means "scan every row"; any other value means
                                    ' "check only that row".
                                    oPos = -1
                                End Try

                                'loop thru defined rows once if oPos=-1 (will find the row since oSymbolHandle was defined)
                                'or loop thru defined rows once if not first time to find the row
                                'NOTE: UserData variables only last for current session, thus defined for each table everytime AutoCAD is started 
                                Dim oHandleList As String = ""
                                ' When oPos is set, the first iteration jumps straight to the
                                ' cached row, and the check at the end of the body leaves the loop
                                ' after that single pass. If the cached row no longer has readable
                                ' "Handle" data, nothing in this table is updated in this call.
                                For i As Integer = 0 To oTable.Rows.Count - 1
                                    If oPos <> -1 Then i = oPos
                                    Dim IsOk As Boolean = True
                                    Try
                                        oHandleList = oTable.Rows(i).GetCustomData("Handle")
                                    Catch ex As System.Exception
                                        IsOk = False
                                    End Try
                                    If IsOk Then
                                        Dim oIsErased As String
                                        Try
                                            ' A row without "IsErased" data is treated as "False".
                                            ' Rows marked "True" by the erase handler are never
                                            ' rewritten here.
                                            oIsErased = oTable.Rows(i).GetCustomData("IsErased")
                                        Catch ex As System.Exception
                                            oIsErased = "False"
                                        End Try
                                        If Not oIsErased.ToUpperInvariant = "TRUE" Then
                                            ' SYS items are matched only by property column. This
                                            ' path never checks the row's handle list and never
                                            ' writes the row cache, so it updates the first
                                            ' non-erased row whose cell differs.
                                            If ItemChanged.ToUpperInvariant.Contains("SYS") Then
                                                'update by using symbol SYS values
                                                Dim oQty As Integer

                                                For c As Integer = 0 To oTable.Columns.Count - 1
                                                    Dim IsOk2 As Boolean = True
                                                    Dim oColumnName As String
                                                    Try
                                                        oColumnName = oTable.Columns(c).GetCustomData("ColumnName")
                                                    Catch ex As System.Exception
                                                        IsOk2 = False
                                                    End Try

                                                    If IsOk2 Then
                                                        If oColumnName.ToUpperInvariant = "QTY" Or _
                                                           oColumnName.ToUpperInvariant = "QUANTITY" Then
                                                            ' The cell value is converted to Integer without a
                                                            ' Try. Non-numeric quantity text throws to the outer
                                                            ' Catch, which aborts changes for all tables.
                                                            oQty = oTable.Cells(i, c).Value
                                                        End If

                                                        ' The property column is the one whose "ColumnName"
                                                        ' equals the property's InternalName, compared
                                                        ' case-insensitively.
                                                        If oProp.InternalName.ToUpperInvariant = oColumnName.ToUpperInvariant Then
                                                            ' A null cell becomes "" so the ToUpperInvariant
                                                            ' comparisons below cannot fail on Nothing.
                                                            If oTable.Cells(i, c).Value Is Nothing Then
                                                                oTable.Cells(i, c).Value = ""
                                                            End If

                                                            Dim NewQty As String = oProp.Value
                                                            ' For OnCounting properties the value is per unit,
                                                            ' so it is scaled by the row quantity. For example,
                                                            ' "2.5" with a quantity of 4 gives "10". A blank
                                                            ' value stays blank instead of failing CDbl.
                                                            If oProp.Datatype = PropertySpec.EnumDataType.OnCounting Then
                                                                If oProp.Value.Trim <> "" Then
                                                                    NewQty = CDbl(oProp.Value) * oQty
                                                                End If
                                                            End If

                                                            Dim NewCellValue As String
                                                            ' When the display name contains "{", the text from
                                                            ' the last "{" is appended as a unit with braces
                                                            ' turned into parentheses. For example, name "Length
                                                            ' {mm}" and NewQty "10" give "10 (mm)".
                                                            If oProp.Name.Contains("{") Then
                                                                NewCellValue = NewQty & " " & oProp.Name.Remove(0, oProp.Name.LastIndexOf("{"))
                                                                NewCellValue = NewCellValue.Replace("{", "(")
                                                                NewCellValue = NewCellValue.Replace("}", ")")
                                                            Else
                                                                NewCellValue = NewQty
                                                            End If


                                                            ' A cell is changed only if its text differs,
                                                            ' case-insensitively, from both the bare value and
                                                            ' the unit form. A cell showing "10 (mm)" is
                                                            ' therefore left alone.
                                                            If oTable.Cells(i, c).Value.ToUpperInvariant <> NewQty.ToUpperInvariant Then
                                                                If oTable.Cells(i, c).Value.ToUpperInvariant <> NewCellValue.ToUpperInvariant Then
                                                                    ' The raw oProp.Value and the numeric datatype are
                                                                    ' passed on, not NewQty or NewCellValue, together
                                                                    ' with the upper-cased internal name as the key.
                                                                    SetCustomData(oTable, i, c, oProp.InternalName.ToUpperInvariant, oProp.Value, CStr(CInt(oProp.Datatype)))
                                                                    IsFound = True
                                                                    ' At most one cell is updated per table per call.
                                                                    Exit For
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                                ' The row is marked "IsChanged" and the row scan for
                                                ' this table stops. If nothing changed, the scan
                                                ' moves on to the next row.
                                                If IsFound Then
                                                    oTable.Rows(i).SetCustomData("IsChanged", "True")
                                                    Exit For
                                                End If
                                            Else
                                                'update by using component item
                                                If oHandleList.Split(";"c).Any(Function(h) h.Trim.ToUpperInvariant.Replace("KEY", "") = oSymbolHandle.Trim.ToUpperInvariant.Replace("KEY", "")) Then
                                                    'If oSymbolHandle = oid for sourcesymbol, get column with fieldname Qty and asmid
                                                    Dim oQty As Integer
                                                    For c As Integer = 0 To oTable.Columns.Count - 1
                                                        Dim IsOk2 As Boolean = True
                                                        Dim oColumnName As String
                                                        Try
                                                            oColumnName = oTable.Columns(c).GetCustomData("ColumnName")
                                                        Catch ex As System.Exception
                                                            IsOk2 = False
                                                        End Try

                                                        If IsOk2 Then
                                                            'get modified item in property
                                                            If oProp.InternalName.ToUpperInvariant = "ASSEMBLYID" Or
                                                               oProp.InternalName.ToUpperInvariant = "ITEMID" Then
                                                                'if LINEID is found, update if ASMID changes
                                                                If oColumnName.ToUpperInvariant = "LINEID" Then
                                                                    'add separator lookup
                                                                    Dim oSeparator As String = "."
                                                                    ' The separator defaults to "." and is "-" only when
                                                                    ' the drawing settings choose HyphenMinus.
                                                                    If drgSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.HyphenMinus Then
                                                                        oSeparator = "-"
                                                                    End If
                                                                    'end of add separator lookup

                                                                    'Extract original assembly id
                                                                    Dim oOriginalAssemblyID As String
                                                                    Try
                                                                        ' The LINEID text is read as assembly, separator,
                                                                        ' rest, and everything before the first separator is
                                                                        ' the assembly ID. "A1.3" gives "A1". With no
                                                                        ' separator, IndexOf returns -1 and Remove throws,
                                                                        ' so the assembly becomes empty; a null cell value
                                                                        ' does the same.
                                                                        oOriginalAssemblyID = oTable.Cells(i, c).Value.ToString.Remove(oTable.Cells(i, c).Value.ToString.IndexOf(oSeparator))
                                                                    Catch
                                                                        oOriginalAssemblyID = String.Empty
                                                                    End Try

                                                                    'Extract original lineid
                                                                    Dim oLineId As String
                                                                    If oOriginalAssemblyID <> String.Empty Then
                                                                        ' Removing the "A1." prefix from "A1.3" leaves "3".
                                                                        ' Without a prefix the whole cell text is the line
                                                                        ' ID, and a null value becomes "".
                                                                        oLineId = oTable.Cells(i, c).Value.ToString.Substring(oOriginalAssemblyID.Length + oSeparator.Length)
                                                                    Else
                                                                        oLineId = CStr(oTable.Cells(i, c).Value)
                                                                    End If

                                                                    If oProp.InternalName.ToUpperInvariant = "ASSEMBLYID" Then
                                                                        'Update ASMID -> LINEID
                                                                        If (oOriginalAssemblyID.ToUpperInvariant <> oProp.Value.ToUpperInvariant And oProp.Value <> "") Then
                                                                            SetCustomData(oTable, i, c, "LINEID", oProp.Value & oSeparator & oLineId, CStr(CInt(oProp.Datatype)))
                                                                        ElseIf (oOriginalAssemblyID.ToUpperInvariant <> oProp.Value.ToUpperInvariant) Then
                                                                            ' A cleared assembly ID drops the prefix, so "A1.3"
                                                                            ' becomes "3". An empty original with an empty new
                                                                            ' value matches and is left unchanged.
                                                                            SetCustomData(oTable, i, c, "LINEID", oLineId, CStr(CInt(oProp.Datatype)))
                                                                        End If
                                                                    ElseIf oProp.InternalName.ToUpperInvariant = "ITEMID" Then
                                                                        'Update ITEMID -> LINEID
                                                                        'get the quantity of this component item row
                                                                        Dim oCompItemQty As Integer
                                                                        ' This search finds the row's quantity separately
                                                                        ' from oQty. Columns without "ColumnName" or with
                                                                        ' non-integer quantity text are skipped by the
                                                                        ' Catch, so oCompItemQty is assigned only from a
                                                                        ' value Integer.Parse accepts.
                                                                        For jwb As Integer = 0 To oTable.Columns.Count - 1
                                                                            Dim IsOk3 As Boolean = True
                                                                            Dim oSymColumnName As String
                                                                            Try
                                                                                oSymColumnName = oTable.Columns(jwb).GetCustomData("ColumnName")
                                                                                If oSymColumnName.ToUpperInvariant = "QTY" Or
                                                                                   oSymColumnName.ToUpperInvariant = "QUANTITY" Then
                                                                                    oCompItemQty = Integer.Parse(oTable.Cells(i, jwb).Value)
                                                                                    Exit For
                                                                                End If
                                                                            Catch ex As System.Exception
                                                                                IsOk3 = False
                                                                            End Try
                                                                        Next jwb
                                                                        ' The symbol handle is converted to a Long and
                                                                        ' resolved in ActiveDWGDocument. A handle that does
                                                                        ' not convert or resolve throws to the outer Catch
                                                                        ' and aborts every table's changes.
                                                                        Dim oSymbolObjId As ObjectId = ActiveDWGDocument.Database.GetObjectId(False, New Handle(CType(oSymbolHandle, Long)), Nothing)
                                                                        'get name of wrapping block assembly id
                                                                        Dim oWrappingBlockAssemblyId As String = oInsSymbol.GetAssemblyID(oSymbolObjId)
                                                                        ' With more than one item on the row, a trailing
                                                                        ' line number is cut from the new ITEMID value.
                                                                        If oCompItemQty > 1 Then
                                                                            Dim oItemIDWithOutLineID As String
                                                                            If oWrappingBlockAssemblyId <> "" Then
                                                                                ' For a wrapped symbol, the leading assembly part is
                                                                                ' dropped first: "B2.7.1" becomes "7.1". If there is
                                                                                ' no separator, IndexOf gives -1 and Substring(0)
                                                                                ' keeps the whole value.
                                                                                Dim oItemNoLineNo = oProp.Value.ToString.Substring(oProp.Value.ToString.IndexOf(oSeparator) + 1)
                                                                                Try
                                                                                    ' The text is then cut at the next separator, so
                                                                                    ' "7.1" becomes "7". A value with no separator makes
                                                                                    ' Remove throw and is kept whole.
                                                                                    oItemIDWithOutLineID = oItemNoLineNo.ToString.Remove(oItemNoLineNo.IndexOf(oSeparator))
                                                                                Catch
                                                                                    oItemIDWithOutLineID = oItemNoLineNo.ToString
                                                                                End Try
                                                                            Else
                                                                                Try
                                                                                    ' For an unwrapped symbol, only the first cut is
                                                                                    ' made, so "7.1" becomes "7".
                                                                                    oItemIDWithOutLineID = oProp.Value.ToString.Remove(oProp.Value.ToString.IndexOf(oSeparator))
                                                                                Catch
                                                                                    oItemIDWithOutLineID = oProp.Value.ToString
                                                                                End Try
                                                                            End If
                                                                            ' When the cell had an assembly prefix, it is kept
                                                                            ' in front of the stripped item ID. For example,
                                                                            ' "A1" with "7" gives "A1.7". This branch compares
                                                                            ' the old line ID with the full new value, not with
                                                                            ' the stripped one.
                                                                            If oLineId.ToUpperInvariant <> oProp.Value.ToUpperInvariant And oOriginalAssemblyID <> "" Then
                                                                                SetCustomData(oTable, i, c, "LINEID", oOriginalAssemblyID & oSeparator & oItemIDWithOutLineID, CStr(CInt(oProp.Datatype)))
                                                                            ElseIf oLineId.ToUpperInvariant <> oItemIDWithOutLineID.ToUpperInvariant Then
                                                                                SetCustomData(oTable, i, c, "LINEID", oItemIDWithOutLineID, CStr(CInt(oProp.Datatype)))
                                                                            End If
                                                                        Else
                                                                            ' With one item or fewer, the new value is used
                                                                            ' whole. A wrapped symbol keeps the cell's original
                                                                            ' assembly prefix, so "A1" and "7" give "A1.7".
                                                                            If oWrappingBlockAssemblyId <> "" Then
                                                                                If (oLineId.ToUpperInvariant <> oProp.Value.ToUpperInvariant And oOriginalAssemblyID <> "") Then
                                                                                    SetCustomData(oTable, i, c, "LINEID", oOriginalAssemblyID & oSeparator & oProp.Value, CStr(CInt(oProp.Datatype)))
                                                                                ElseIf (oLineId.ToUpperInvariant <> oProp.Value.ToUpperInvariant) Then
                                                                                    ' Here the cell had no assembly prefix, so the bare
                                                                                    ' value is written.
                                                                                    SetCustomData(oTable, i, c, "LINEID", oProp.Value, CStr(CInt(oProp.Datatype)))
                                                                                End If
                                                                            Else
                                                                                ' An unwrapped symbol always gets the bare value,
                                                                                ' which drops any assembly prefix the cell had.
                                                                                If (oLineId.ToUpperInvariant <> oProp.Value.ToUpperInvariant) Then
                                                                                    SetCustomData(oTable, i, c, "LINEID", oProp.Value, CStr(CInt(oProp.Datatype)))
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If

                                                                    ' IsFound is set once the LINEID column is reached,
                                                                    ' even if no branch above wrote a new value. The row
                                                                    ' is then still marked "IsChanged" and cached.
                                                                    IsFound = True
                                                                    Exit For
                                                                End If
                                                            Else
                                                                If oColumnName.ToUpperInvariant = "QTY" Or _
                                                                    oColumnName.ToUpperInvariant = "QUANTITY" Then
                                                                    ' This is the same unguarded Integer conversion as
                                                                    ' in the SYS path, so non-numeric quantity text
                                                                    ' aborts the whole call.
                                                                    oQty = oTable.Cells(i, c).Value
                                                                End If

                                                                If oProp.InternalName.ToUpperInvariant = oColumnName.ToUpperInvariant Then
                                                                    If oTable.Cells(i, c).Value Is Nothing Then
                                                                        oTable.Cells(i, c).Value = ""
                                                                    End If

                                                                    ' NewQty and NewCellValue are built the same way as
                                                                    ' in the SYS path, for example "2.5" × 4 with name
                                                                    ' "Length {mm}" gives "10 (mm)".
                                                                    Dim NewQty As String = oProp.Value
                                                                    If oProp.Datatype = PropertySpec.EnumDataType.OnCounting Then
                                                                        If oProp.Value.Trim <> "" Then
                                                                            NewQty = CDbl(oProp.Value) * oQty
                                                                        End If
                                                                    End If

                                                                    ' IsCalculated means the shown text already matches
                                                                    ' the new value, bare or with its unit. In that case
                                                                    ' only the raw value cached in the cell decides
                                                                    ' whether anything changes.
                                                                    Dim IsCalculated As Boolean = False

                                                                    Dim NewCellValue As String
                                                                    If oProp.Name.Contains("{") Then
                                                                        NewCellValue = NewQty & " " & oProp.Name.Remove(0, oProp.Name.LastIndexOf("{"))
                                                                        NewCellValue = NewCellValue.Replace("{", "(")
                                                                        NewCellValue = NewCellValue.Replace("}", ")")
                                                                    Else
                                                                        NewCellValue = NewQty
                                                                    End If

                                                                    'Check if value needs updating
                                                                    If oTable.Cells(i, c).Value.ToUpperInvariant <> NewQty.ToUpperInvariant Then
                                                                        ' When the text differs from both forms, the cell is
                                                                        ' rewritten through SetCustomData and the column
                                                                        ' scan stops.
                                                                        If oTable.Cells(i, c).Value.ToUpperInvariant <> NewCellValue.ToUpperInvariant Then
                                                                            SetCustomData(oTable, i, c, oProp.InternalName.ToUpperInvariant, oProp.Value, CStr(CInt(oProp.Datatype)))
                                                                            IsFound = True
                                                                            Exit For
                                                                        Else
                                                                            IsCalculated = True
                                                                        End If
                                                                    Else
                                                                        IsCalculated = True
                                                                    End If

                                                                    If IsCalculated Then
                                                                        Dim oCellValue As String = ""
                                                                        Try
                                                                            ' The cell's custom data under the upper-cased
                                                                            ' internal name holds the raw value from the last
                                                                            ' update. A matching text with a different cached
                                                                            ' raw value, for example a formula value, still
                                                                            ' counts as a change.
                                                                            oCellValue = TryCast(oTable.Cells(i, c), CellRange).GetCustomData(oProp.InternalName.ToUpperInvariant)
                                                                            If Not oCellValue.ToUpperInvariant = oProp.Value.ToUpperInvariant Then
                                                                                'Save the original value cached in that cell, 
                                                                                'Replace the qty value with its original value 
                                                                                'so that formulas included with the value can be calculated 
                                                                                'before the qty value is multiplied, and then added to the celln 
                                                                                TryCast(oTable.Cells(i, c), CellRange).SetCustomData(oProp.InternalName.ToUpperInvariant, oProp.Value)
                                                                                ' The datatype is stored with the raw value so both
                                                                                ' describe the same update.
                                                                                TryCast(oTable.Cells(i, c), CellRange).SetCustomData("DATATYPE", oProp.Datatype)
                                                                                ' ACI index 0 is ByBlock, and "CellColor" is set to
                                                                                ' 0 to match. Any red or white colour from the erase
                                                                                ' handler is therefore replaced.
                                                                                TryCast(oTable.Cells(i, c), CellRange).ContentColor = Color.FromColorIndex(ColorMethod.ByAci, 0)
                                                                                'Due to the change in component item/description, save the new color index value
                                                                                TryCast(oTable.Cells(i, c), CellRange).SetCustomData("CellColor", 0)
                                                                                IsFound = True
                                                                                Exit For
                                                                            End If
                                                                        Catch ex As System.Exception
                                                                            ' Any exception, such as missing or null cached
                                                                            ' data, ends the column scan without marking the row
                                                                            ' as found.
                                                                            Exit For
                                                                        End Try
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                    ' Only this component path caches the row index, so
                                                    ' later calls for the same symbol and table check
                                                    ' just that row.
                                                    If IsFound Then
                                                        'Mark row as updated
                                                        oTable.Rows(i).SetCustomData("IsChanged", "True")

                                                        ' UserData is not part of the transaction, so the
                                                        ' cached index stays even if the transaction is
                                                        ' later aborted. Removing a key that is not present
                                                        ' does nothing, which lets the Remove then Add
                                                        ' sequence replace an existing entry.
                                                        Try
                                                            'Remove items from dictionary
                                                            ActiveDWGDocument.UserData.Remove(oSymbolHandle & oTable.Handle.Value.ToString)
                                                            'Add record to dictionary if a changed symbol was discovered
                                                            ActiveDWGDocument.UserData.Add(oSymbolHandle & oTable.Handle.Value.ToString, i)
                                                        Catch ex As System.Exception
                                                        End Try
                                                        ' A found row ends the row scan for this table.
                                                        Exit For
                                                    End If
                                                    ' An unchanged row also ends the scan, so only the
                                                    ' first row containing the handle is considered.
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    End If
                                    'Only the remembered row is checked
                                    If oPos <> -1 Then Exit For
                                Next i
                                ' Only tables where a row was found get the application registered
                                ' and the tag written.
                                If IsFound = True Then
                                    'Register the xdata application
                                    RegisterXDataApp(objDoc, tr, "VESTHyDrawConnectorList")


                                    'Tag table as the one modified
                                    Dim oBuffer As New ResultBuffer
                                    ' The new XData names "VESTHyDrawConnectorList" again, so the
                                    ' table still matches the selection filter on later calls.
                                    oBuffer.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawConnectorList"))
                                    ' A real-typed item is built from False, placed after the
                                    ' application name.
                                    oBuffer.Add(New TypedValue(DxfCode.ExtendedDataReal, False))
                                    oTable.XData = oBuffer
                                End If
                            End If
                        Next

                        ' A single commit applies every table's changes together.
                        tr.Commit()
                    Catch ex As System.Exception
                        ' Any exception aborts the changes for all tables, including tables
                        ' processed before the failure, and is swallowed without notice.
                        tr.Abort()
                    End Try
                Finally
                    ' The transaction is disposed before the lock is released, whether the commit
                    ' succeeded or not.
                    tr.Dispose()
                    lock.Dispose()
                End Try
            End If
        End If
    End Sub

#End Region

End Class
