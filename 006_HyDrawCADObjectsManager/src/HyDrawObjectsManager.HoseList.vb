Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports HyDrawSystem
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_InsertSymbol

Partial Public Class HyDrawObjectsManager
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' Called after a symbol is erased. It finds every ports-list table in the drawing and checks
    ''' each row's symbol handles. A row is marked IsErased when at least one of its symbols is
    ''' erased. If all of the row's symbols are erased, every non-empty cell is recolored. If only
    ''' some are erased, just the first QTY, QUANTITY or ITEMID cell is recolored. All edits happen
    ''' in one transaction, so any exception rolls back the whole pass.
    ''' </summary>
    Public Shared Sub UpdatePortListTableForErased(Optional ByVal DeletedHandle As String = "")
        Dim oActiveDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim aobjIDs() As ObjectId
        Dim oTypedValue(0) As TypedValue
        ' The filter matches only entities that carry extended data registered under this
        ' application name, so only ports-list tables are selected.
        oTypedValue.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawPortsList"), 0)
        Dim oSelectionFilter As New SelectionFilter(oTypedValue)
        ' SelectAll scans the whole drawing without prompting. When nothing matches, the status is
        ' not OK and the method does nothing.
        Dim objPromtSelRes As PromptSelectionResult = oActiveDoc.Editor.SelectAll(oSelectionFilter)
        Dim objSelSet As SelectionSet = objPromtSelRes.Value
        Dim IsPortErased As Boolean
        If objPromtSelRes.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            objSelSet = objPromtSelRes.Value
            If Not objSelSet Is Nothing Then
                Dim actTrans As Transaction = oActiveDoc.Database.TransactionManager.StartTransaction()
                Using actTrans
                Try
                    aobjIDs = objSelSet.GetObjectIds
                    For Each objID As ObjectId In aobjIDs
                        ' Tables are opened for read and are only upgraded to write once a row is
                        ' known to need a change.
                        Dim obj As Entity = actTrans.GetObject(objID, OpenMode.ForRead)
                        Dim oTable As Table
                        Dim ocellRange As CellRange
                        If TypeOf (obj) Is Table Then
                            oTable = obj
                            For I = 0 To oTable.Rows.Count - 1
                                ' Assumes the row qualifies. It is cleared only when the row has
                                ' no Handle custom data, such as title or header rows.
                                IsPortErased = True
                                Dim strPortHandle As String
                                Try
                                    ocellRange = oTable.Rows(I)
                                    ' Handle holds the row's symbol handles as a comma-separated
                                    ' list of decimal numbers. One row can therefore stand for
                                    ' several symbols.
                                    strPortHandle = CType(ocellRange.GetCustomData("Handle"), String)
                                    ' Rows that do not reference the given handle are skipped
                                    ' before any lookup, so only rows tied to the deleted symbol
                                    ' are re-evaluated.
                                    If strPortHandle.Contains(DeletedHandle.ToString) = False Then Continue For
                                Catch ex As Exception
                                    ' GetCustomData throws when the key is missing. That exception
                                    ' is how rows without symbol data are recognised and left
                                    ' alone.
                                    IsPortErased = False
                                End Try

                                If IsPortErased Then
                                    Dim IsErasedCounter As Integer = 0
                                    ' For example, "1201,1202,1203" gives three handles. If two of
                                    ' them are erased, the counter ends at 2 against a length of
                                    ' 3, so the row counts as partly erased.
                                    Dim oHandleArray As String() = strPortHandle.Split(",")
                                    For Each strHandle As String In oHandleArray
                                        Dim oErasedObjId As ObjectId
                                        Dim lngHandle As Long
                                        Try
                                            ' Each handle string is parsed as a decimal Long and
                                            ' resolved without creating a new entry. A parse or
                                            ' lookup failure is swallowed and that handle is
                                            ' simply not counted as erased.
                                            lngHandle = CType(strHandle, Long)
                                            oErasedObjId = oActiveDoc.Database.GetObjectId(False, New Handle(lngHandle), 0)
                                            If oErasedObjId.IsErased Then IsErasedCounter += 1
                                        Catch ex As Exception
                                        End Try
                                    Next


                                    If IsErasedCounter > 0 Then
                                        ' The write upgrade is deferred until here, so tables
                                        ' whose rows all still have live symbols are never opened
                                        ' for write.
                                        oTable.UpgradeOpen()
                                        ocellRange = oTable.Rows(I)
                                        ' Other code reads this flag. UpdateHoseListTable skips
                                        ' any row where IsErased is "True".
                                        ocellRange.SetCustomData("IsErased", "True")
                                        ' Only when every handle in the row is erased does the
                                        ' whole row get recolored. Otherwise only a single key
                                        ' cell is marked.
                                        If IsErasedCounter = oHandleArray.Length Then
                                            For J = 0 To oTable.Columns.Count - 1
                                                ' Empty cells are skipped. Contents(0) is read only
                                                ' from cells that hold a value.
                                                If oTable.Cells(I, J).Value IsNot Nothing Then
                                                    Dim oCellContent As CellContent = oTable.Cells(I, J).Contents(0)
                                                    Try
                                                        ' The cell's current color index is saved as
                                                        ' CellColor before recoloring, unless the cell already
                                                        ' shows the highlight color, so the original color
                                                        ' stays recorded on the cell.
                                                        If Not oCellContent.ContentColor = If(oTable.Cells(0, 0).Contents(0).ContentColor = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red), Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.White), Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red)) Then
                                                            CType(oTable.Cells(I, J), CellRange).SetCustomData("CellColor", oCellContent.ContentColor.ColorIndex)
                                                        End If
                                                        ' The highlight color contrasts with the title cell
                                                        ' at row 0, column 0. If the title is red, erased
                                                        ' cells turn white; otherwise they turn red. This
                                                        ' keeps erased rows distinguishable even when the
                                                        ' table already uses red.
                                                        If oTable.Cells(0, 0).Contents(0).ContentColor =
                                                            Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red) Then
                                                            oCellContent.ContentColor = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.White)
                                                        Else
                                                            oCellContent.ContentColor = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red)
                                                        End If
                                                    Catch ex As Exception
                                                    End Try
                                                End If
                                            Next
                                        Else
                                            ' Partly erased row: the column names stored as
                                            ' ColumnName custom data are searched for the first
                                            ' quantity or item-ID column.
                                            For K = 0 To oTable.Columns.Count - 1
                                                Dim IsCustomDataExist As Boolean = True
                                                Dim strColName As String
                                                Try
                                                    ' Columns without a ColumnName entry throw here and
                                                    ' are treated as having no name. They are never
                                                    ' recolored.
                                                    strColName = CType(oTable.Columns(K).GetCustomData("ColumnName"), String)
                                                Catch ex As Exception
                                                    IsCustomDataExist = False
                                                End Try

                                                If IsCustomDataExist = True Then
                                                    ' The comparison is case-insensitive, so "Qty",
                                                    ' "QUANTITY" and "ItemID" all match.
                                                    If strColName.ToUpperInvariant = "QTY" Or strColName.ToUpperInvariant = "QUANTITY" Or strColName.ToUpperInvariant = "ITEMID" Then
                                                        Dim oCellContent As CellContent = oTable.Cells(I, K).Contents(0)
                                                        Try
                                                            ' Same save-then-toggle scheme as the fully erased
                                                            ' case, applied to just this one cell.
                                                            If Not oCellContent.ContentColor = If(oTable.Cells(0, 0).Contents(0).ContentColor = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red), Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.White), Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red)) Then CType(oTable.Cells(I, K), CellRange).SetCustomData("CellColor", oCellContent.ContentColor.ColorIndex)
                                                            If oTable.Cells(0, 0).Contents(0).ContentColor =
                                                                Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red) Then
                                                                oCellContent.ContentColor = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.White)
                                                            Else
                                                                oCellContent.ContentColor = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red)
                                                            End If
                                                            ' Only the first matching column is highlighted.
                                                            ' Later QTY or ITEMID columns in the same row are
                                                            ' left unchanged.
                                                            Exit For
                                                        Catch ex As Exception
                                                        End Try
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            Next

                        End If

                    Next
                    ' Commit happens only after every selected table has been processed. A failure
                    ' in any table rolls back the changes to all of them.
                    actTrans.Commit()
                Catch ex As Exception
                    ' Any exception that escapes the per-cell handlers discards every edit made in
                    ' this call.
                    actTrans.Abort()
                End Try
                End Using
            End If
        End If

    End Sub

    ''' <summary>
    ''' Called when a symbol property changes. It finds each hose-list table and writes the new
    ''' value into the matching cell of one row, then flags that row IsChanged. When ItemChanged
    ''' contains "SYS", the first non-erased row whose cell differs is updated. Otherwise only the
    ''' row whose Handle list contains oSymbolHandle is updated. ASSEMBLYID and ITEMID changes
    ''' rebuild the HOSEID cell rather than a column of the same name.
    ''' </summary>
    Private Shared Sub UpdateHoseListTable(ByVal oSymbolHandle As String, oProp As PropertySpec, ItemChanged As String)
        'update PortList table if any change in symbol's properties


        Dim oActiveDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' Used further down to read the assembly ID of the changed symbol.
        Dim oSymbolPersistentProperties As New SymbolProperty(oActiveDoc)

        'read settings
        drgSettings = CUtility.ReadData(oActiveDoc)

        Dim aobjIDs() As ObjectId
        Dim oTypedValue(0) As TypedValue
        ' Only tables tagged with this application name are selected. The XData written at the end
        ' of this method keeps that tag on the table.
        oTypedValue.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawHoseList"), 0)
        Dim oSelectionFilter As New SelectionFilter(oTypedValue)
        Dim objPromtSelRes As PromptSelectionResult = oActiveDoc.Editor.SelectAll(oSelectionFilter)
        Dim objSelSet As SelectionSet = objPromtSelRes.Value
        If objPromtSelRes.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            objSelSet = objPromtSelRes.Value
            If Not objSelSet Is Nothing Then
                Dim actTrans As Transaction = oActiveDoc.Database.TransactionManager.StartTransaction()
                ' The document stays locked for writing until the Finally block, together with the
                ' transaction.
                Dim oDocLock As DocumentLock = oActiveDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                ' Never filled or read by this method.
                Dim oRowHashTable As New Hashtable
                Try
                    aobjIDs = objSelSet.GetObjectIds
                    For Each objID As ObjectId In aobjIDs
                        Dim obj As Entity = actTrans.GetObject(objID, OpenMode.ForRead)
                        Dim oTable As Table
                        Dim ocellRange As CellRange
                        If TypeOf (obj) Is Table Then
                            oTable = obj
                            ' Every selected table is upgraded to write up front, because a row
                            ' change can happen anywhere in the scan that follows.
                            oTable.UpgradeOpen()
                            ' Tracks whether any cell in this table was rewritten. It decides both
                            ' the IsChanged row flag and whether the table's XData is rewritten.
                            Dim IsRowChanged As Boolean = False

                            Dim iRow As Integer
                            Try
                                ' The cache key is the symbol handle concatenated with the table's
                                ' handle value. For example, symbol "1234" and table handle 567
                                ' give "1234567". A stored row index lets the scan start directly
                                ' at the row last updated for this symbol in this table.
                                If oActiveDoc.UserData(oSymbolHandle & oTable.Handle.Value.ToString) Is Nothing Then
                                    iRow = -1
                                Else
                                    iRow = CType(oActiveDoc.UserData(oSymbolHandle & oTable.Handle.Value.ToString), Integer)
                                End If

                            Catch ex As Exception
                                ' Any failure reading the cache falls back to a full scan of all
                                ' rows.
                                iRow = -1
                            End Try


                            For I = 0 To oTable.Rows.Count - 1
                                ' Replaces the loop counter with the cached row index, so the
                                ' checks below run against that row first.
                                If iRow <> -1 Then I = iRow : iRow = -1

                                Dim IsHoseHandleExist As Boolean = True
                                Dim strSymbolHandle As String
                                Try
                                    ocellRange = oTable.Rows(I)
                                    strSymbolHandle = CType(ocellRange.GetCustomData("Handle"), String)
                                Catch ex As Exception
                                    ' Rows without Handle custom data, such as title or header
                                    ' rows, are skipped.
                                    IsHoseHandleExist = False
                                End Try

                                If IsHoseHandleExist Then
                                    Dim sIsErased As String
                                    Try
                                        ocellRange = oTable.Rows(I)
                                        sIsErased = CType(ocellRange.GetCustomData("IsErased"), String)
                                    Catch ex As Exception
                                        ' A missing IsErased entry means the erase pass never
                                        ' flagged the row, so it is treated as live.
                                        sIsErased = "False"
                                    End Try

                                    ' Rows flagged by UpdatePortListTableForErased are never
                                    ' rewritten.
                                    If sIsErased.ToUpperInvariant <> "TRUE" Then
                                        ' In "SYS" mode the row is not matched against the symbol
                                        ' handle. The first live row whose property cell differs
                                        ' receives the new value.
                                        If ItemChanged.ToUpperInvariant.Contains("SYS") Then
                                            ' Filled from the quantity column as the columns are
                                            ' scanned left to right. It holds a usable quantity
                                            ' only if that column comes before the property's own
                                            ' column.
                                            Dim iQty As Integer

                                            For J = 0 To oTable.Columns.Count - 1
                                                Dim IsCustomDataExist As Boolean = True
                                                Dim strColName As String
                                                Try
                                                    strColName = CType(oTable.Columns(J).GetCustomData("ColumnName"), String)
                                                Catch ex As Exception
                                                    IsCustomDataExist = False
                                                End Try

                                                If IsCustomDataExist = True Then
                                                    If strColName.ToUpperInvariant = "QTY" Or strColName.ToUpperInvariant = "QUANTITY" Then
                                                        ' The cell value is converted implicitly to Integer.
                                                        iQty = oTable.Cells(I, J).Value
                                                    End If

                                                    ' The target column is the one whose ColumnName
                                                    ' equals the property's InternalName, compared
                                                    ' case-insensitively.
                                                    If oProp.InternalName.ToUpperInvariant = strColName.ToUpperInvariant Then
                                                        If oTable.Cells(I, J).Value Is Nothing Then
                                                            ' An empty cell is given an empty string first, so
                                                            ' the string comparisons below have a value to work
                                                            ' with.
                                                            oTable.Cells(I, J).Value = ""
                                                        End If

                                                        Dim strValue As String = oProp.Value
                                                        Dim strValue2 As String
                                                        If oProp.Datatype = HyDrawSystem.PropertySpec.EnumDataType.DblWithQty Then
                                                            ' For quantity-scaled doubles the displayed value is
                                                            ' the per-item value times the quantity. For
                                                            ' example, "2.5" with a quantity of 4 gives "10".
                                                            If oProp.Value.Trim <> "" Then strValue = CType(oProp.Value, Double) * iQty
                                                        End If

                                                        If oProp.Name.Contains("{") Then
                                                            ' A unit suffix is taken from the last "{" in the
                                                            ' display name. For example, "Length {mm}" turns
                                                            ' "10" into "10 (mm)". The cell counts as unchanged
                                                            ' if it matches either form, ignoring case.
                                                            strValue2 = strValue & " " & oProp.Name.Remove(0, oProp.Name.LastIndexOf("{"))
                                                            strValue2 = strValue2.Replace("{", "(")
                                                            strValue2 = strValue2.Replace("}", ")")
                                                        Else
                                                            strValue2 = strValue
                                                        End If


                                                        If oTable.Cells(I, J).Value.ToUpperInvariant <> strValue.ToUpperInvariant Then
                                                            If oTable.Cells(I, J).Value.ToUpperInvariant <> strValue2.ToUpperInvariant Then
                                                                ' Passes the raw property value, not the
                                                                ' quantity-scaled or unit-suffixed text, together
                                                                ' with the datatype converted to a string.
                                                                Call SetCustomData(oTable, I, J, oProp.InternalName.ToUpperInvariant, oProp.Value, CType(oProp.Datatype, String))
                                                                IsRowChanged = True
                                                                ' Only one cell per row is rewritten in a single
                                                                ' call.
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next

                                            If IsRowChanged Then
                                                ocellRange = oTable.Rows(I)
                                                ocellRange.SetCustomData("IsChanged", "True")
                                                ' In "SYS" mode, scanning stops at the first row
                                                ' that changed, so at most one row per table is
                                                ' updated.
                                                Exit For
                                            End If

                                        Else
                                            ' Normal mode only handles the row whose Handle list
                                            ' contains the changed symbol's handle. Each ";"- or ","-separated
                                            ' entry, with any "KEY" marker removed, is compared with it.
                                            If Array.Exists(strSymbolHandle.ToUpperInvariant.Replace("KEY", "").Split(";"c, ","c), Function(h As String) h.Trim = oSymbolHandle) Then
                                                Dim iQty As Integer
                                                'found the row for its symbol, start to check data in each col
                                                For J = 0 To oTable.Columns.Count - 1
                                                    Dim IsCustomDataExist As Boolean = True
                                                    Dim strColName As String
                                                    Try
                                                        strColName = CType(oTable.Columns(J).GetCustomData("ColumnName"), String)
                                                    Catch ex As Exception
                                                        IsCustomDataExist = False
                                                    End Try

                                                    If IsCustomDataExist = True Then
                                                        ' An assembly or item ID change is not written to a
                                                        ' column of the same name. Instead it rebuilds the
                                                        ' composite HOSEID cell.
                                                        If oProp.InternalName.ToUpperInvariant = "ASSEMBLYID" Or oProp.InternalName.ToUpperInvariant = "ITEMID" Then
                                                            If strColName.ToUpperInvariant = "HOSEID" Then

                                                                Dim sSep = "."

                                                                ' The separator between the assembly part and the
                                                                ' tag in a hose ID defaults to "." and becomes "-"
                                                                ' when the drawing settings choose a hyphen.
                                                                If drgSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Hyphen Then
                                                                    sSep = "-"
                                                                End If

                                                                'valid hose
                                                                Dim strAsyID As String
                                                                Try
                                                                    ' The text before the first separator is the
                                                                    ' assembly part. For example, "A1.H3" gives "A1". A
                                                                    ' value with no separator makes IndexOf return -1,
                                                                    ' Remove throws, and the assembly part becomes
                                                                    ' empty.
                                                                    strAsyID = oTable.Cells(I, J).Value.ToString.Remove(oTable.Cells(I, J).Value.ToString.IndexOf(sSep))
                                                                Catch ex As Exception
                                                                    strAsyID = String.Empty
                                                                End Try

                                                                Dim strTag As String
                                                                If strAsyID <> String.Empty Then
                                                                    ' The tag is the rest after removing the assembly
                                                                    ' prefix and separator. For example, "A1.H3" gives
                                                                    ' "H3". Without a prefix, the whole cell is the tag.
                                                                    strTag = oTable.Cells(I, J).Value.ToString.Replace(strAsyID & sSep, "")
                                                                Else
                                                                    strTag = oTable.Cells(I, J).Value
                                                                End If


                                                                If oProp.InternalName.ToUpperInvariant = "ASSEMBLYID" Then

                                                                    ' A new non-empty assembly that differs from the
                                                                    ' current one becomes the new prefix. For example,
                                                                    ' "B2" turns "A1.H3" into "B2.H3". An empty value
                                                                    ' with an existing prefix drops the prefix and
                                                                    ' leaves "H3". An equal value writes nothing.
                                                                    If strAsyID.ToUpperInvariant <> oProp.Value.ToUpperInvariant And oProp.Value <> "" Then
                                                                        Call SetCustomData(oTable, I, J, "HOSEID", oProp.Value & sSep & strTag, oProp.Datatype)
                                                                    Else
                                                                        If strAsyID.ToUpperInvariant <> oProp.Value.ToUpperInvariant Then
                                                                            Call SetCustomData(oTable, I, J, "HOSEID", strTag, oProp.Datatype)
                                                                        End If
                                                                    End If


                                                                Else

                                                                    If oProp.InternalName.ToUpperInvariant = "ITEMID" Then
                                                                        Dim iQtyID As Integer

                                                                        ' Looks up the row's quantity. A non-numeric
                                                                        ' quantity throws and the scan moves on, so the
                                                                        ' quantity can stay 0 and the single-item branch
                                                                        ' below is taken.
                                                                        For K = 0 To oTable.Columns.Count - 1
                                                                            Dim IsCustomDataExist2 As Boolean = True
                                                                            Dim strColName2 As String
                                                                            Try
                                                                                strColName2 = CType(oTable.Columns(K).GetCustomData("ColumnName"), String)
                                                                                If strColName2.ToUpperInvariant = "QTY" Or strColName2.ToUpperInvariant = "QUANTITY" Then
                                                                                    iQtyID = Integer.Parse(oTable.Cells(I, K).Value)
                                                                                    Exit For
                                                                                End If
                                                                            Catch ex As Exception
                                                                                IsCustomDataExist2 = False
                                                                            End Try
                                                                        Next

                                                                        ' The symbol handle string is parsed as a decimal
                                                                        ' Long to find the symbol and read its current
                                                                        ' assembly ID.
                                                                        Dim oSymbolId As ObjectId = ActiveDWGDocument.Database.GetObjectId(False, New Handle(CType(oSymbolHandle, Long)), 0)
                                                                        Dim strSymbolAsmId As String = oSymbolPersistentProperties.GetAssemblyID(oSymbolId)

                                                                        ' For a row with a quantity above 1, the new item ID
                                                                        ' is cut down to one segment before it is compared
                                                                        ' or written.
                                                                        If iQtyID > 1 Then

                                                                            Dim strPropValue As String
                                                                            If strSymbolAsmId <> "" Then
                                                                                ' When the symbol has an assembly ID, the text up to
                                                                                ' and including the first separator is dropped and
                                                                                ' the rest is cut at the next separator. For
                                                                                ' example, "A1.H3.2" gives "H3.2" and then "H3".
                                                                                ' With no second separator the remainder is kept
                                                                                ' whole.
                                                                                Dim strValue As String = oProp.Value.ToString.Substring(oProp.Value.ToString.IndexOf(sSep) + 1)

                                                                                Try
                                                                                    strPropValue = strValue.ToString.Remove(strValue.IndexOf(sSep))
                                                                                Catch ex As Exception
                                                                                    strPropValue = strValue.ToString
                                                                                End Try

                                                                            Else
                                                                                Try
                                                                                    ' Without an assembly ID, the value is cut at its
                                                                                    ' first separator. For example, "H3.2" gives "H3". A
                                                                                    ' value with no separator is kept as it is.
                                                                                    strPropValue = oProp.Value.ToString.Remove(oProp.Value.ToString.IndexOf(sSep))
                                                                                Catch ex As Exception
                                                                                    strPropValue = oProp.Value.ToString
                                                                                End Try

                                                                            End If


                                                                            ' If the row already had an assembly prefix, that
                                                                            ' prefix is kept in front of the trimmed tag, as in
                                                                            ' "A1" plus "H3" giving "A1.H3". Otherwise the
                                                                            ' trimmed tag is written alone when it differs.
                                                                            If strTag.ToUpperInvariant <> oProp.Value.ToUpperInvariant And strAsyID <> "" Then
                                                                                Call SetCustomData(oTable, I, J, "HOSEID", strAsyID & sSep & strPropValue, oProp.Datatype)
                                                                            Else
                                                                                If strTag.ToUpperInvariant <> strPropValue.ToUpperInvariant Then
                                                                                    Call SetCustomData(oTable, I, J, "HOSEID", strPropValue, oProp.Datatype)
                                                                                End If
                                                                            End If

                                                                        Else
                                                                            ' For single items the full property value becomes
                                                                            ' the tag. The existing prefix is kept only when
                                                                            ' both the symbol and the row have an assembly part.
                                                                            If strSymbolAsmId <> "" Then
                                                                                If strTag.ToUpperInvariant <> oProp.Value.ToUpperInvariant And strAsyID <> "" Then
                                                                                    Call SetCustomData(oTable, I, J, "HOSEID", strAsyID & sSep & oProp.Value, oProp.Datatype)
                                                                                Else
                                                                                    If strTag.ToUpperInvariant <> oProp.Value.ToUpperInvariant Then
                                                                                        Call SetCustomData(oTable, I, J, "HOSEID", oProp.Value, oProp.Datatype)
                                                                                    End If
                                                                                End If

                                                                            Else
                                                                                If strTag.ToUpperInvariant <> oProp.Value.ToUpperInvariant Then
                                                                                    Call SetCustomData(oTable, I, J, "HOSEID", oProp.Value, oProp.Datatype)
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If


                                                                ' Set once the HOSEID column has been handled,
                                                                ' whether or not a write took place, so the row is
                                                                ' flagged and cached in either case.
                                                                IsRowChanged = True
                                                                Exit For
                                                            End If


                                                        Else
                                                            If strColName.ToUpperInvariant = "QTY" Or strColName.ToUpperInvariant = "QUANTITY" Then
                                                                ' The same left-to-right quantity capture as in
                                                                ' "SYS" mode. It feeds the DblWithQty scaling below.
                                                                iQty = oTable.Cells(I, J).Value
                                                            End If

                                                            If oProp.InternalName.ToUpperInvariant = strColName.ToUpperInvariant Then
                                                                If oTable.Cells(I, J).Value Is Nothing Then
                                                                    oTable.Cells(I, J).Value = ""
                                                                End If
                                                                Dim strValue As String = oProp.Value
                                                                If oProp.Datatype = HyDrawSystem.PropertySpec.EnumDataType.DblWithQty Then
                                                                    If oProp.Value.Trim <> "" Then strValue = CType(oProp.Value, Double) * iQty
                                                                End If

                                                                ' Set when the visible text already matches. In that
                                                                ' case the hidden value stored on the cell is
                                                                ' checked instead.
                                                                Dim bSameValue As Boolean = False
                                                                Dim strValue2 As String
                                                                If oProp.Name.Contains("{") Then
                                                                    strValue2 = strValue & " " & oProp.Name.Remove(0, oProp.Name.LastIndexOf("{"))
                                                                    strValue2 = strValue2.Replace("{", "(")
                                                                    strValue2 = strValue2.Replace("}", ")")
                                                                Else
                                                                    strValue2 = strValue
                                                                End If

                                                                If oTable.Cells(I, J).Value.ToUpperInvariant <> strValue.ToUpperInvariant Then
                                                                    If oTable.Cells(I, J).Value.ToUpperInvariant <> strValue2.ToUpperInvariant Then
                                                                        Call SetCustomData(oTable, I, J, oProp.InternalName.ToUpperInvariant, oProp.Value, CType(oProp.Datatype, String))
                                                                        IsRowChanged = True
                                                                        Exit For
                                                                    Else
                                                                        bSameValue = True
                                                                    End If
                                                                Else
                                                                    bSameValue = True
                                                                End If

                                                                If bSameValue = True Then
                                                                    Dim strValue3 As String = ""
                                                                    Try
                                                                        ' The cell keeps the raw property value under the
                                                                        ' upper-cased InternalName key. If the stored value
                                                                        ' differs, only that data and the datatype are
                                                                        ' refreshed, and the cell color is reset to index 0
                                                                        ' with CellColor 0 recorded.
                                                                        strValue3 = CType(oTable.Cells(I, J).GetCustomData(oProp.InternalName.ToUpperInvariant), String)
                                                                        If strValue3.ToUpperInvariant <> oProp.Value.ToUpperInvariant Then
                                                                            oTable.Cells(I, J).SetCustomData(oProp.InternalName.ToUpperInvariant, oProp.Value)
                                                                            oTable.Cells(I, J).SetCustomData("DATATYPE", oProp.Datatype)
                                                                            oTable.Cells(I, J).ContentColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 0)
                                                                            oTable.Cells(I, J).SetCustomData("CellColor", 0)
                                                                            IsRowChanged = True
                                                                            Exit For
                                                                        End If
                                                                    Catch ex As Exception
                                                                        ' If the cell has no stored value for this key,
                                                                        ' GetCustomData throws and the column scan ends
                                                                        ' without marking the row changed.
                                                                        Exit For
                                                                    End Try
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Next

                                                If IsRowChanged = True Then
                                                    ' Flags the row for later processing and caches its
                                                    ' index, so the next change to the same symbol jumps
                                                    ' straight to this row.
                                                    Dim orow As CellRange = oTable.Rows(I)
                                                    orow.SetCustomData("IsChanged", "True")
                                                    Try
                                                        ' A Hashtable Add throws on an existing key, so any
                                                        ' old entry is removed first. Failures here only
                                                        ' lose the cache, not the edit.
                                                        ActiveDWGDocument.UserData.Remove(oSymbolHandle & oTable.Handle.Value.ToString)
                                                        ActiveDWGDocument.UserData.Add(oSymbolHandle & oTable.Handle.Value.ToString, I)
                                                    Catch ex As Exception
                                                    End Try


                                                    Exit For
                                                Else
                                                    ' Once the symbol's row is found the scan stops,
                                                    ' whether or not anything changed.
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                            If IsRowChanged = True Then

                                ' The application name must be registered before XData that uses
                                ' it is attached.
                                Call RegisterXDataApp(oActiveDoc, actTrans, "VESTHyDrawHoseList")
                                Dim oReadRBPorts As New ResultBuffer
                                oReadRBPorts.Add(New TypedValue(DxfCode.ExtendedDataRegAppName,
                                                                "VESTHyDrawHoseList"))
                                ' The table's XData is replaced by the application name plus a
                                ' single real entry built from False. Keeping the name is what
                                ' lets later SelectAll calls find this table again.
                                oReadRBPorts.Add(New TypedValue(DxfCode.ExtendedDataReal, False))

                                oTable.XData = oReadRBPorts
                            End If
                        End If
                    Next

                    ' Changes to all hose-list tables are committed together.
                    actTrans.Commit()
                Catch ex As Exception
                    ' Any unhandled exception discards every edit from this call, including the
                    ' cleared cells and the XData.
                    actTrans.Abort()
                Finally
                    ' The transaction and the document lock are always released, even after an
                    ' abort.
                    actTrans.Dispose()
                    oDocLock.Dispose()
                End Try
            End If
        End If

    End Sub

End Class
