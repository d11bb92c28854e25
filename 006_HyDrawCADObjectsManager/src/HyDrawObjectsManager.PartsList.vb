Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports HyDrawCAD_InsertSymbol.SymbolProperty
Imports HyDrawSystem.PropertySpec
Imports System.IO.FileStream
Imports VestLocalization.Localization

Partial Public Class HyDrawObjectsManager
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

#Region "PartsList"
    ''' <summary>
    ''' Finds every parts-list table in the active drawing and updates the row that belongs to the
    ''' changed symbol. oSymbolHandle is the symbol's handle text, oProp the property that changed,
    ''' and ItemChanged is matched as a substring of each row's "Handle" custom data. An ItemChanged
    ''' containing "SYS" takes the system path; anything else takes the symbol path, which also
    ''' handles ASSEMBLYID and ITEMID. Changed cells get custom data and a colour, and the row is
    ''' flagged "IsChanged".
    ''' </summary>
    Private Shared Sub UpdatePartListTable(ByVal oSymbolHandle As String, ByVal oProp As HyDrawSystem.PropertySpec, ByVal ItemChanged As String)
        Dim mDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' Needed only on the ITEMID path, where GetAssemblyID is asked whether the symbol itself
        ' carries an assembly number.
        Dim mSybolsProperty As New HyDrawCAD_InsertSymbol.SymbolProperty(mDocument)
        drgSettings = HyDrawCAD2022_Utility.CUtility.ReadData(mDocument)
        Dim partListIDs() As ObjectId

        ' A one-item filter on the registered application "VESTHyDrawPartsList" selects only
        ' entities that carry this marker, which is the same marker written back to a changed
        ' table below.
        Dim ftb(0) As TypedValue
        ftb.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawPartsList"), 0)
        Dim filter As New SelectionFilter(ftb)
        Dim pr As PromptSelectionResult = mDocument.Editor.SelectAll(filter)
        Dim ss As SelectionSet = pr.Value
        ' If no entity carries the marker, SelectAll does not return OK and the method does
        ' nothing.
        If pr.Status = PromptStatus.OK Then
            ss = pr.Value
            If Not ss Is Nothing Then
                ' One transaction covers all matching tables, so any exception inside the loop
                ' aborts every table's changes together.
                Dim tr As Transaction = mDocument.Database.TransactionManager.StartTransaction()
                ' The document is locked for writing before entities are opened for write; the
                ' lock is released in the Finally after the transaction is disposed.
                Dim mDocumentLock As DocumentLock = mDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Try
                    Try

                        partListIDs = ss.GetObjectIds()
                        For Each objId As ObjectId In partListIDs
                            ' Everything is first opened for read; only entities that prove to be
                            ' tables are upgraded for write on the next lines.
                            Dim oEnt As Entity = DirectCast(tr.GetObject(objId, OpenMode.ForRead), Entity)
                            If TypeOf oEnt Is Table Then
                                Dim mPartListTable As Table = oEnt
                                mPartListTable.UpgradeOpen()
                                ' These two quantity variables are declared once per table, not
                                ' per row, so a row without a readable quantity cell keeps the
                                ' value from an earlier row, starting at 0.
                                Dim RowAssemblyID As Integer
                                Dim ColumnAssemblyID As Integer
                                ' Set whenever any cell of this table is changed; it drives the
                                ' "IsChanged" row flag and the rewrite of the table's XData after
                                ' the row loop.
                                Dim cssVerify As Boolean = False
                                Dim ChangedRowIndex As Integer
                                Try
                                    ' The remembered row is stored in the document's UserData
                                    ' under symbol handle + ItemChanged + table handle, for
                                    ' example "2A3" + "SYS" + "1234" giving "2A3SYS1234"; if there
                                    ' is no entry, or its value can't become an Integer, the scan
                                    ' starts at row 0.
                                    If mDocument.UserData(oSymbolHandle.ToString + ItemChanged + mPartListTable.Handle.Value.ToString) Is Nothing Then
                                        ChangedRowIndex = -1
                                    Else
                                        ChangedRowIndex = mDocument.UserData(oSymbolHandle.ToString + ItemChanged + mPartListTable.Handle.Value.ToString)
                                    End If
                                Catch ex As Exception

                                    ChangedRowIndex = -1
                                End Try

                                ' The loop variable is overwritten on the first pass when a row
                                ' was remembered: with a stored 5, the first pass handles row 5
                                ' and the loop then carries on with 6, 7 and so on, so rows 0 to 4
                                ' are not visited in that call.
                                For rowIndex = 0 To mPartListTable.Rows.Count - 1
                                    If ChangedRowIndex <> -1 Then
                                        rowIndex = ChangedRowIndex
                                        ' Cleared at once so the jump happens only on the first
                                        ' pass.
                                        ChangedRowIndex = -1
                                    End If
                                    Dim cssOK As Boolean = True
                                    Dim oHandle As String
                                    Try
                                        ' Rows without "Handle" custom data, such as header or
                                        ' title rows, throw here and are passed over.
                                        oHandle = mPartListTable.Rows(rowIndex).GetCustomData("Handle")
                                    Catch ex As Exception
                                        cssOK = False
                                    End Try
                                    If cssOK Then
                                        ' A case-insensitive substring test, so one row's "Handle"
                                        ' text can hold several keys and still match.
                                        If oHandle.ToUpperInvariant.Contains(ItemChanged.ToUpperInvariant) Then
                                            Dim IsErased As String
                                            Try
                                                ' A row with no "IsErased" data counts as not
                                                ' erased; rows marked erased by
                                                ' UpdatePartListTableForReplace are left untouched.
                                                IsErased = mPartListTable.Rows(rowIndex).GetCustomData("IsErased")
                                            Catch ex As Exception
                                                IsErased = "False"
                                            End Try
                                            If IsErased.ToUpperInvariant <> "TRUE" Then
                                                ' System path: no test against oSymbolHandle is
                                                ' made, so the first matching row whose property
                                                ' cell differs is updated.
                                                If ItemChanged.ToUpperInvariant.Contains("SYS") Then
                                                    For clmIndex = 0 To mPartListTable.Columns.Count - 1
                                                        Dim css As Boolean = True
                                                        Dim oColumnName As String
                                                        Try
                                                            oColumnName = mPartListTable.Columns(clmIndex).GetCustomData("ColumnName")
                                                        Catch ex As Exception
                                                            css = False
                                                        End Try
                                                        If css Then
                                                            ' The quantity becomes the factor for numeric
                                                            ' properties. It is read only as the columns are
                                                            ' walked, so the quantity column has to lie left of
                                                            ' the property column to apply to this row.
                                                            If oColumnName.ToUpperInvariant = "QTY" Or oColumnName.ToUpperInvariant = "QUANTITY" Then
                                                                RowAssemblyID = mPartListTable.Cells(rowIndex, clmIndex).Value
                                                            End If
                                                            ' A column is matched to the property when its
                                                            ' "ColumnName" custom data equals the property's
                                                            ' InternalName, ignoring case.
                                                            If oProp.InternalName.ToUpperInvariant = oColumnName.ToUpperInvariant Then
                                                                ' An empty cell is turned into "" so the
                                                                ' ToUpperInvariant comparisons below do not run on
                                                                ' Nothing.
                                                                If mPartListTable.Cells(rowIndex, clmIndex).Value Is Nothing Then mPartListTable.Cells(rowIndex, clmIndex).Value = ""
                                                                Dim newValueWithFactor As String = oProp.Value
                                                                If oProp.Datatype = HyDrawSystem.PropertySpec.EnumDataType.Numeric Then
                                                                    If oProp.Value.Trim <> "" Then
                                                                        ' Numeric values are scaled by the row quantity
                                                                        ' through late-bound string to number conversion.
                                                                        ' For example, "2.5" with quantity 4 gives "10". A
                                                                        ' non-empty value that isn't numeric throws here,
                                                                        ' which reaches the outer Catch and aborts the
                                                                        ' transaction.
                                                                        newValueWithFactor = oProp.Value * RowAssemblyID
                                                                    End If
                                                                End If
                                                                Dim newValueWithFactorWithSymbolsProperty As String
                                                                ' The unit is taken from the last "{" of the display
                                                                ' name to its end, and the braces become brackets:
                                                                ' with name "Pressure {bar}" and value "10" this
                                                                ' gives "10 (bar)".
                                                                If oProp.Name.Contains("{") Then
                                                                    newValueWithFactorWithSymbolsProperty = newValueWithFactor & " " & oProp.Name.Remove(0, oProp.Name.LastIndexOf("{"))
                                                                    newValueWithFactorWithSymbolsProperty = newValueWithFactorWithSymbolsProperty.Replace("{", "(")
                                                                    newValueWithFactorWithSymbolsProperty = newValueWithFactorWithSymbolsProperty.Replace("}", ")")
                                                                Else
                                                                    newValueWithFactorWithSymbolsProperty = newValueWithFactor
                                                                End If
                                                                ' The cell counts as current if its text matches
                                                                ' either the bare scaled value or the value with its
                                                                ' unit. For example, "10" or "10 (bar)" in any case
                                                                ' leaves it unchanged.
                                                                If mPartListTable.Cells(rowIndex, clmIndex).Value.ToUpperInvariant <> newValueWithFactor.ToUpperInvariant Then
                                                                    If mPartListTable.Cells(rowIndex, clmIndex).Value.ToUpperInvariant <> newValueWithFactorWithSymbolsProperty.ToUpperInvariant Then

                                                                        ' The cell text itself is not rewritten here:
                                                                        ' SetCustomData stores the unscaled oProp.Value
                                                                        ' under the property's name, records the data type
                                                                        ' and turns the cell red.
                                                                        SetCustomData(mPartListTable, rowIndex, clmIndex, oProp.InternalName.ToUpperInvariant, oProp.Value, oProp.Datatype)

                                                                        cssVerify = True
                                                                        ' Only the first differing cell of the row is
                                                                        ' handled per call.
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                    ' After one row changes, it is flagged and the row
                                                    ' loop stops, so the system path alters at most one
                                                    ' row per table per call.
                                                    If cssVerify Then
                                                        mPartListTable.Rows(rowIndex).SetCustomData("IsChanged", "True")
                                                        ChangedRowIndex = rowIndex
                                                        Exit For
                                                    End If

                                                Else
                                                    ' Symbol path: one of the row's keys must hold the
                                                    ' symbol's own handle, e.g. "Key26_Comp" for 26.
                                                    If oHandle.ToUpperInvariant.Split(";"c).Any(Function(h) h.Replace("KEY", "").Split("_"c)(0) = oSymbolHandle) Then

                                                        For clmIndex = 0 To mPartListTable.Columns.Count - 1
                                                            Dim css As Boolean = True
                                                            Dim oColumnName As String
                                                            Try
                                                                oColumnName = mPartListTable.Columns(clmIndex).GetCustomData("ColumnName")
                                                            Catch ex As Exception
                                                                css = False
                                                            End Try
                                                            If css Then
                                                                ' Assembly and item numbers both live in the ITEMID
                                                                ' column as "assembly<sep>item", for example "3.12",
                                                                ' so either change rewrites that one cell.
                                                                If oProp.InternalName.ToUpperInvariant = "ASSEMBLYID" Or oProp.InternalName.ToUpperInvariant = "ITEMID" Then
                                                                    If oColumnName.ToUpperInvariant = "ITEMID" Then

                                                                        Dim itemIDSep As String = "."
                                                                        If drgSettings.ComponentItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.Minus Then itemIDSep = "-"
                                                                        Dim RowitemID As String
                                                                        Try
                                                                            ' The prefix is the text before the first separator.
                                                                            ' With no separator, IndexOf gives -1, Remove throws
                                                                            ' and the prefix is empty. "3.12" gives "3"; "12"
                                                                            ' gives "".
                                                                            RowitemID = mPartListTable.Cells(rowIndex, clmIndex).Value.ToString.Remove(mPartListTable.Cells(rowIndex, clmIndex).Value.ToString.IndexOf(itemIDSep))
                                                                        Catch ex As Exception
                                                                            RowitemID = String.Empty
                                                                        End Try
                                                                        Dim RowitemIDstandHere As String
                                                                        If RowitemID <> String.Empty Then
                                                                            ' The remainder is the cell text with "prefix<sep>"
                                                                            ' removed, so "3.12" leaves "12"; with no prefix the
                                                                            ' whole text is the remainder.
                                                                            RowitemIDstandHere = mPartListTable.Cells(rowIndex, clmIndex).Value.ToString.Replace(RowitemID & itemIDSep, "")
                                                                        Else
                                                                            RowitemIDstandHere = mPartListTable.Cells(rowIndex, clmIndex).Value
                                                                        End If
                                                                        If oProp.InternalName.ToUpperInvariant = "ASSEMBLYID" Then
                                                                            ' A new, different assembly number replaces the
                                                                            ' prefix. With value "5", the cell "3.12" is
                                                                            ' recorded as "5.12".
                                                                            If RowitemID.ToUpperInvariant <> oProp.Value.ToUpperInvariant And oProp.Value <> "" Then
                                                                                SetCustomData(mPartListTable, rowIndex, clmIndex, "ITEMID", oProp.Value & itemIDSep & RowitemIDstandHere, oProp.Datatype)
                                                                            Else
                                                                                ' An empty assembly number that differs from the
                                                                                ' prefix drops it, so "3.12" is recorded as "12".
                                                                                If RowitemID.ToUpperInvariant <> oProp.Value.ToUpperInvariant Then
                                                                                    SetCustomData(mPartListTable, rowIndex, clmIndex, "ITEMID", RowitemIDstandHere, oProp.Datatype)
                                                                                Else
                                                                                    If RowitemID.ToUpperInvariant = oProp.Value.ToUpperInvariant Then
                                                                                        Dim IsChangedValue As String = ""
                                                                                        Try
                                                                                            ' The prefix already matches, so any earlier
                                                                                            ' highlight is cleared by setting the content colour
                                                                                            ' to ACI 0 (ByBlock), and the row still counts as
                                                                                            ' changed.
                                                                                            DirectCast(mPartListTable.Cells(rowIndex, clmIndex), CellRange).ContentColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 0)
                                                                                            cssVerify = True
                                                                                        Catch ex As Exception
                                                                                        End Try

                                                                                    End If

                                                                                End If
                                                                            End If
                                                                        ElseIf oProp.InternalName.ToUpperInvariant = "ITEMID" Then

                                                                            Dim oAssemblyID As ObjectId
                                                                            Dim tmpassemblyID As String
                                                                            ' Finds this row's quantity so the ITEMID rules can
                                                                            ' tell a single part from one with quantity above 1.
                                                                            ' A quantity that Integer.Parse rejects is caught
                                                                            ' and the search goes on to later columns.
                                                                            For clmIdx = 0 To mPartListTable.Columns.Count - 1
                                                                                Dim cssAss As Boolean = True
                                                                                Try
                                                                                    Dim zoQuantity As String
                                                                                    zoQuantity = mPartListTable.Columns(clmIdx).GetCustomData("ColumnName")
                                                                                    If zoQuantity.ToUpperInvariant = "QTY" Or zoQuantity.ToUpperInvariant = "QUANTITY" Then
                                                                                        ColumnAssemblyID = Integer.Parse(mPartListTable.Cells(rowIndex, clmIdx).Value)
                                                                                        Exit For
                                                                                    End If
                                                                                Catch ex As Exception
                                                                                    cssAss = False
                                                                                End Try
                                                                            Next
                                                                            ' Goes from the symbol's handle text to its ObjectId
                                                                            ' so the symbol's own assembly number can be read.
                                                                            oAssemblyID = ActiveDWGDocument.Database.GetObjectId(False, New Handle(oSymbolHandle), 0)
                                                                            tmpassemblyID = mSybolsProperty.GetAssemblyID(oAssemblyID)
                                                                            ' Quantity above 1: only one segment of the new item
                                                                            ' number is kept. If the symbol has an assembly
                                                                            ' number, it is the part between the first and
                                                                            ' second separator, so "5.7.2" gives "7". If not, it
                                                                            ' is the part before the first separator, so "7.2"
                                                                            ' gives "7". With no separator the whole value (or
                                                                            ' remainder) is kept.
                                                                            If ColumnAssemblyID > 1 Then
                                                                                Dim newAssemblyID As String
                                                                                If tmpassemblyID <> "" Then
                                                                                    Dim wspace = oProp.Value.ToString.Substring(oProp.Value.ToString.IndexOf(itemIDSep) + 1)
                                                                                    Try
                                                                                        newAssemblyID = wspace.ToString.Remove(wspace.IndexOf(itemIDSep))
                                                                                    Catch ex As Exception
                                                                                        newAssemblyID = wspace.ToString
                                                                                    End Try
                                                                                Else
                                                                                    Try
                                                                                        newAssemblyID = oProp.Value.ToString.Remove(oProp.Value.ToString.IndexOf(itemIDSep))
                                                                                    Catch ex As Exception
                                                                                        newAssemblyID = oProp.Value.ToString
                                                                                    End Try
                                                                                End If

                                                                                ' A row that already has a prefix keeps it and gets
                                                                                ' the new segment after it; for example, prefix "3"
                                                                                ' and segment "7" give "3.7". Otherwise the segment
                                                                                ' alone is stored, if it differs from the current
                                                                                ' remainder.
                                                                                If RowitemIDstandHere.ToUpperInvariant <> oProp.Value.ToUpperInvariant And RowitemID <> "" Then
                                                                                    SetCustomData(mPartListTable, rowIndex, clmIndex, "ITEMID", RowitemID & itemIDSep & newAssemblyID, oProp.Datatype)
                                                                                Else
                                                                                    If RowitemIDstandHere.ToUpperInvariant <> newAssemblyID Then
                                                                                        SetCustomData(mPartListTable, rowIndex, clmIndex, "ITEMID", newAssemblyID, oProp.Datatype)
                                                                                    End If
                                                                                End If
                                                                            Else
                                                                                ' Quantity of 1 or less: if the symbol has an
                                                                                ' assembly number, the row's prefix is kept in front
                                                                                ' of the full new item number, so prefix "3" and
                                                                                ' value "12" give "3.12". With no prefix, the value
                                                                                ' alone is stored.
                                                                                If tmpassemblyID <> "" Then
                                                                                    If RowitemIDstandHere.ToUpperInvariant <> oProp.Value.ToUpperInvariant And RowitemID <> "" Then
                                                                                        SetCustomData(mPartListTable, rowIndex, clmIndex, "ITEMID", RowitemID & itemIDSep & oProp.Value, oProp.Datatype)
                                                                                    Else
                                                                                        If RowitemIDstandHere.ToUpperInvariant <> oProp.Value.ToUpperInvariant Then
                                                                                            SetCustomData(mPartListTable, rowIndex, clmIndex, "ITEMID", oProp.Value, oProp.Datatype)
                                                                                        End If
                                                                                    End If
                                                                                Else
                                                                                    ' No assembly number on the symbol: the whole item
                                                                                    ' number is stored if it differs from the current
                                                                                    ' remainder.
                                                                                    If RowitemIDstandHere.ToUpperInvariant <> oProp.Value.ToUpperInvariant Then
                                                                                        SetCustomData(mPartListTable, rowIndex, clmIndex, "ITEMID", oProp.Value, oProp.Datatype)
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                        ' Reaching the ITEMID column always counts as a
                                                                        ' change, even when none of the SetCustomData calls
                                                                        ' above fired.
                                                                        cssVerify = True
                                                                        Exit For
                                                                    End If
                                                                Else
                                                                    ' Other properties follow the same scaling and unit
                                                                    ' rules as the system path, but they are limited to
                                                                    ' this symbol's row.
                                                                    If oColumnName.ToUpperInvariant = "QTY" Or oColumnName.ToUpperInvariant = "QUANTITY" Then
                                                                        RowAssemblyID = mPartListTable.Cells(rowIndex, clmIndex).Value
                                                                    End If
                                                                    If oProp.InternalName.ToUpperInvariant = oColumnName.ToUpperInvariant Then
                                                                        If mPartListTable.Cells(rowIndex, clmIndex).Value Is Nothing Then mPartListTable.Cells(rowIndex, clmIndex).Value = ""
                                                                        Dim newValueWithFactor As String = oProp.Value
                                                                        If oProp.Datatype = HyDrawSystem.PropertySpec.EnumDataType.Numeric Then
                                                                            If oProp.Value.Trim <> "" Then
                                                                                newValueWithFactor = oProp.Value * RowAssemblyID
                                                                            End If
                                                                        End If
                                                                        Dim IsnewValueIsHandleValue As Boolean = False
                                                                        Dim newValueWithFactorWithSymbolsProperty As String
                                                                        If oProp.Name.Contains("{") Then
                                                                            newValueWithFactorWithSymbolsProperty = newValueWithFactor & " " & oProp.Name.Remove(0, oProp.Name.LastIndexOf("{"))
                                                                            newValueWithFactorWithSymbolsProperty = newValueWithFactorWithSymbolsProperty.Replace("{", "(")
                                                                            newValueWithFactorWithSymbolsProperty = newValueWithFactorWithSymbolsProperty.Replace("}", ")")
                                                                        Else
                                                                            newValueWithFactorWithSymbolsProperty = newValueWithFactor
                                                                        End If

                                                                        ' If the visible text differs from both forms, the
                                                                        ' new value is stored and highlighted. If the text
                                                                        ' already matches, the stored custom data is checked
                                                                        ' next instead.
                                                                        If mPartListTable.Cells(rowIndex, clmIndex).Value.ToUpperInvariant <> newValueWithFactor.ToUpperInvariant Then
                                                                            If mPartListTable.Cells(rowIndex, clmIndex).Value.ToUpperInvariant <> newValueWithFactorWithSymbolsProperty.ToUpperInvariant Then

                                                                                SetCustomData(mPartListTable, rowIndex, clmIndex, oProp.InternalName.ToUpperInvariant, oProp.Value, oProp.Datatype)

                                                                                cssVerify = True
                                                                                Exit For
                                                                            Else
                                                                                IsnewValueIsHandleValue = True
                                                                            End If
                                                                        Else
                                                                            IsnewValueIsHandleValue = True
                                                                        End If

                                                                        ' The text already shows the value, so only the
                                                                        ' custom data is compared. A different stored value
                                                                        ' is replaced, the highlight is reset to ACI 0 with
                                                                        ' "CellColor" 0, and the row counts as changed.
                                                                        If IsnewValueIsHandleValue Then


                                                                            Dim IsChangedValue As String = ""
                                                                            Try
                                                                                IsChangedValue = DirectCast(mPartListTable.Cells(rowIndex, clmIndex), CellRange).GetCustomData(oProp.InternalName.ToUpperInvariant)
                                                                                If IsChangedValue.ToUpperInvariant <> oProp.Value.ToUpperInvariant Then
                                                                                    DirectCast(mPartListTable.Cells(rowIndex, clmIndex), CellRange).SetCustomData(oProp.InternalName.ToUpperInvariant, oProp.Value)
                                                                                    DirectCast(mPartListTable.Cells(rowIndex, clmIndex), CellRange).SetCustomData("DATATYPE", oProp.Datatype)
                                                                                    DirectCast(mPartListTable.Cells(rowIndex, clmIndex), CellRange).ContentColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 0)
                                                                                    DirectCast(mPartListTable.Cells(rowIndex, clmIndex), CellRange).SetCustomData("CellColor", 0)
                                                                                    cssVerify = True
                                                                                    Exit For
                                                                                End If
                                                                            Catch ex As Exception
                                                                                ' A cell that has no custom data under this property
                                                                                ' name throws, and the column loop ends without
                                                                                ' marking the row.
                                                                                Exit For
                                                                            End Try
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        Next
                                                        ' Remembers the changed row in UserData so the next
                                                        ' call for the same symbol, item and table starts
                                                        ' its scan at this row.
                                                        If cssVerify Then
                                                            mPartListTable.Rows(rowIndex).SetCustomData("IsChanged", "True")
                                                            Try
                                                                ' UserData is a Hashtable, so the old entry is
                                                                ' removed first because Add throws on a duplicate
                                                                ' key; Remove on a missing key does nothing.
                                                                ActiveDWGDocument.UserData.Remove(oSymbolHandle.ToString + ItemChanged + mPartListTable.Handle.Value.ToString)

                                                                ActiveDWGDocument.UserData.Add(oSymbolHandle.ToString + ItemChanged + mPartListTable.Handle.Value.ToString, rowIndex)
                                                            Catch ex As Exception
                                                            End Try
                                                            Exit For
                                                        End If
                                                        ' On the symbol path the scan stops at the first row
                                                        ' holding the symbol's handle, whether or not
                                                        ' anything changed.
                                                        Exit For
                                                    End If

                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                ' Once the table has changed, the app name is registered and the
                                ' table's XData is replaced. The new XData starts with the same
                                ' application name, so the table is still found by the SelectAll
                                ' filter next time.
                                If cssVerify Then
                                    RegisterXDataApp(mDocument, tr, "VESTHyDrawPartsList")
                                    Dim rcbCo As New ResultBuffer
                                    rcbCo.Add(New TypedValue(CType(DxfCode.ExtendedDataRegAppName, Integer), "VESTHyDrawPartsList"))
                                    rcbCo.Add(New TypedValue(CType(DxfCode.ExtendedDataReal, Integer), False))
                                    mPartListTable.XData = rcbCo

                                End If

                            End If
                        Next
                        ' Commits all tables together; any exception above lands in the Catch and
                        ' nothing is written.
                        tr.Commit()
                    Catch ex As Exception
                        tr.Abort()
                    End Try
                Finally
                    ' The transaction is disposed before the document lock is released, on both
                    ' success and failure.
                    tr.Dispose()
                    mDocumentLock.Dispose()
                End Try
            End If
        End If
    End Sub
#End Region
#Region "UpdatePartListTableforReplace"

    ''' <summary>
    ''' Used when a symbol is replaced: every table carrying the TableName string in its extended
    ''' data has rows pointing at OldSymbolHandle repointed to NewSymbolHandle. Rows that also
    ''' mention "ACCESSORYID" are not repointed; they are marked erased and highlighted instead.
    ''' </summary>
    Public Shared Sub UpdatePartListTableForReplace(ByVal OldSymbolHandle As String, ByVal NewSymbolHandle As String, ByVal TableName As String)
        Dim mDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim partListIDs() As ObjectId
        Dim ftb(0) As TypedValue
        ' TableName is the extended-data application name to filter on, in the same way
        ' "VESTHyDrawPartsList" is used in UpdatePartListTable.
        ftb.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, TableName), 0)
        Dim filter As New SelectionFilter(ftb)
        Dim pr As PromptSelectionResult = mDocument.Editor.SelectAll(filter)
        Dim ss As SelectionSet = pr.Value
        If pr.Status = PromptStatus.OK Then
            ss = pr.Value
            If Not ss Is Nothing Then
                Dim tr As Transaction = mDocument.Database.TransactionManager.StartTransaction()
                Dim mDocumentLock As DocumentLock = mDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Try
                    Try

                        partListIDs = ss.GetObjectIds()
                        For Each objId As ObjectId In partListIDs
                            Dim oEnt As Entity = DirectCast(tr.GetObject(objId, OpenMode.ForRead), Entity)
                            If TypeOf oEnt Is Table Then
                                Dim mPartListTable As Table = oEnt
                                mPartListTable.UpgradeOpen()
                                Dim cssVerify As Boolean = False
                                ' The old handle must stand whole in a row's "Handle" text, not
                                ' inside a longer number: 26 matches KEY26 but not KEY126.
                                Dim WholeOldHandle As New System.Text.RegularExpressions.Regex("(?<![0-9])" & OldSymbolHandle & "(?![0-9])")
                                ' Every row is visited. Unlike UpdatePartListTable, nothing is
                                ' remembered between calls and the scan does not stop at the first
                                ' match.
                                For rowIndex = 0 To mPartListTable.Rows.Count - 1
                                    Dim cssOK As Boolean = True
                                    Dim oHandle As String
                                    Try
                                        oHandle = mPartListTable.Rows(rowIndex).GetCustomData("Handle")
                                    Catch ex As Exception
                                        cssOK = False
                                    End Try
                                    If cssOK Then
                                        If WholeOldHandle.IsMatch(oHandle) Then
                                            If oHandle.ToUpper.Contains("ACCESSORYID") = False Then
                                                ' Replace swaps every whole occurrence of the old
                                                ' handle in the row's "Handle" text, keeping any
                                                ' other keys stored there.
                                                Dim replacedHandle As String = WholeOldHandle.Replace(oHandle, NewSymbolHandle)
                                                mPartListTable.Rows(rowIndex).SetCustomData("Handle", replacedHandle)
                                            Else
                                                Try
                                                    ' Accessory rows are flagged so UpdatePartListTable
                                                    ' passes over them from now on.
                                                    mPartListTable.Rows(rowIndex).SetCustomData("IsErased", "True")
                                                    For clmIndex = 0 To mPartListTable.Columns.Count - 1
                                                        ' Empty cells are left as they are; only cells with
                                                        ' a value are recoloured.
                                                        If mPartListTable.Cells(rowIndex, clmIndex).Value IsNot Nothing Then
                                                            Dim oCellContent As Autodesk.AutoCAD.DatabaseServices.CellContent = mPartListTable.Cells(rowIndex, clmIndex).Contents(0)
                                                            Try

                                                                ' The cell's colour index before the change is saved
                                                                ' in "CellColor" before the content is recoloured.
                                                                DirectCast(mPartListTable.Cells(rowIndex, clmIndex), CellRange).SetCustomData("CellColor", oCellContent.ContentColor.ColorIndex)

                                                                ' The highlight colour depends on the first content
                                                                ' of cell (0,0): if that is red, white is used,
                                                                ' otherwise red.
                                                                If mPartListTable.Cells(0, 0).Contents(0).ContentColor = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red) Then
                                                                    oCellContent.ContentColor = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.White)
                                                                Else
                                                                    oCellContent.ContentColor = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red)
                                                                End If
                                                            Catch ex As Exception

                                                            End Try
                                                        End If
                                                    Next
                                                Catch ex As Exception

                                                End Try

                                            End If
                                        End If
                                    End If

                                Next
                            End If
                        Next

                        ' As in UpdatePartListTable, all tables are committed together or the
                        ' whole transaction is aborted on an exception.
                        tr.Commit()
                    Catch ex As Exception
                        tr.Abort()
                    End Try
                Finally
                    tr.Dispose()
                    mDocumentLock.Dispose()
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Records a changed cell value: stores PropValue under PropName and the data type under
    ''' "DATATYPE" in the cell's custom data, and highlights the first content of the cell. The
    ''' visible cell text is never changed here. mPartListTable must already be open for write.
    ''' </summary>
    Private Shared Sub SetCustomData(ByRef mPartListTable As Table, ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal PropName As String, ByVal PropValue As String, ByVal oDataType As String)

        DirectCast(mPartListTable.Cells(RowIndex, ColumnIndex), CellRange).SetCustomData(PropName, PropValue)
        DirectCast(mPartListTable.Cells(RowIndex, ColumnIndex), CellRange).SetCustomData("DATATYPE", oDataType)
        ' Contents(0) is the cell's first content item, which is what gets recoloured.
        Dim oCellContent As Autodesk.AutoCAD.DatabaseServices.CellContent = mPartListTable.Cells(RowIndex, ColumnIndex).Contents(0)
        Dim CellColorValue As Integer = 0
        Try
            CellColorValue = DirectCast(mPartListTable.Cells(RowIndex, ColumnIndex), CellRange).GetCustomData("CellColor")
        Catch ex As Exception

        End Try
        ' Every changed cell is shown in red, whatever colour it had before.
        oCellContent.ContentColor = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red)
        ' "CellColor" is then set to the colour index of the new red content.
        DirectCast(mPartListTable.Cells(RowIndex, ColumnIndex), CellRange).SetCustomData("CellColor", oCellContent.ContentColor.ColorIndex)
    End Sub
#End Region
End Class
