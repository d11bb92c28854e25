Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication
    ''' <summary>
    ''' Walks every drawing entity tagged with the VESTHyDrawPortsList application name and, for
    ''' each table among them, rewrites the cells of rows whose stored component handles appear in
    ''' oSymbolCol so they match the component's ModelData, DesignData or symbol ItemID. ItemID
    ''' cells are rebuilt from their assembly and item portions, and DOUBLE values are scaled by the
    ''' row's quantity. Rows that changed get an IsChanged flag and the table gets fresh XData. All
    ''' edits share one transaction, so they are committed together or discarded together.
    ''' </summary>
    Private Shared Sub UpdatePortsListTableForComps(oSymbolCol As ObjectIdCollection, drgSettings As HyDrawCAD2022_Utility.Settings, SymbolProp As HyDrawCAD_InsertSymbol.SymbolProperty)
        ' Works on whatever drawing is active when the call is made, so the caller must make the
        ' target drawing current first.
        Dim oActiveDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oSymbolIDsArr As ObjectId()

        ' A one-element filter that matches on the XData application name alone, so any entity
        ' type carrying that XData is returned; non-table entities are weeded out further down.
        Dim oSymbolTVs(0) As TypedValue
        oSymbolTVs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawPortsList"), 0)
        Dim oSymbolSF As New SelectionFilter(oSymbolTVs)
        Dim oSymbolITable As PromptSelectionResult = oActiveDoc.Editor.SelectAll(oSymbolSF)
        Dim oSymbolFSet As SelectionSet = oSymbolITable.Value


        ' 5100 is the numeric value of PromptStatus.OK, so an empty or cancelled selection leaves
        ' the drawing untouched.
        If oSymbolITable.Status = 5100 Then
            oSymbolFSet = oSymbolITable.Value
            If Not oSymbolFSet Is Nothing Then
                Dim oTransaction As Transaction
                ' A single transaction spans all tables, so a failure in any table rolls back the
                ' edits already made to earlier tables as well.
                oTransaction = oActiveDoc.Database.TransactionManager.StartTransaction()
                ' A write lock lets the edits go through even when this runs outside a command
                ' context. The Finally block releases it after the transaction is disposed.
                Dim myDocLock As DocumentLock = oActiveDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Try
                    oSymbolIDsArr = oSymbolFSet.GetObjectIds()
                    For Each oSymbolID As ObjectId In oSymbolIDsArr
                        Dim oSymbolEnt As Entity = oTransaction.GetObject(oSymbolID, OpenMode.ForRead)
                        ' Only Table entities are processed. Other entities that carry the same
                        ' application name are opened for read and then left alone.
                        If TypeOf oSymbolEnt Is Table Then
                            Dim oTable As Table = oSymbolEnt
                            ' The table was opened for read, so it is promoted to write here
                            ' before any cell or XData is changed.
                            oTable.UpgradeOpen()
                            ' gotErr is reset for each selected component's row and merged back
                            ' afterwards, so only rows with a change are flagged IsChanged, and
                            ' the table's XData is rewritten when any row changed.
                            Dim gotErr As Boolean = False
                            For i = 0 To oTable.Rows.Count - 1
                                Dim IDS As String = ""
                                Try
                                    ' Header, title and other rows without a Handle custom data
                                    ' entry either throw or return nothing. In both cases IDS
                                    ' stays empty and the row is skipped.
                                    IDS = CType(oTable.Rows.Item(i), CellRange).GetCustomData("Handle")
                                Catch
                                End Try
                                If IDS <> "" Then
                                    ' The stored text is a comma-separated list of decimal handles
                                    ' that may carry a KEY marker. For example, "KEY1A3,KEY1A4"
                                    ' becomes "1A3,1A4". Values such as these would then fail
                                    ' CLng, which only parses decimal digits.
                                    IDS = IDS.Replace("KEY", "")
                                    Dim Comps() As String = IDS.Split(",").ToArray
                                    For Each CompID As String In Comps
                                        ' The handle is resolved without creating a new object.
                                        ' CLng reads the text as a decimal number, so a handle of
                                        ' 419 must be stored as "419".
                                        Dim objID As ObjectId = ActiveDWGDocument.Database.GetObjectId(False, New Handle(CLng(CompID)), 0)
                                        ' ent is late-bound, so ModelData, DesignData and Symbol
                                        ' are resolved at run time. A missing member, or an
                                        ' unknown ID, only surfaces as an exception caught by the
                                        ' outer handler, which aborts everything.
                                        Dim ent As Object = ActiveHydrawSystem.GetItembyID(CompID)
                                        ' Qty is read from the row's QTY or QUANTITY column before
                                        ' the columns are compared, so DOUBLE values on either
                                        ' side of it are scaled by it; 1 when there is none.
                                        Dim Qty As Integer = 1
                                        ' Components that are not in the caller's collection are
                                        ' skipped. Their rows stay untouched and their row flag is
                                        ' not set.
                                        If oSymbolCol.Contains(objID) Then
                                            Dim wTableChanged As Boolean = gotErr
                                            gotErr = False
                                            For j As Integer = 0 To oTable.Columns.Count - 1
                                                Try
                                                    Dim QtyName As String = CType(oTable.Columns.Item(j), CellRange).GetCustomData("ColumnName")
                                                    If QtyName.ToUpperInvariant() = "QTY" Or QtyName.ToUpperInvariant() = "QUANTITY" Then
                                                        Qty = CType(oTable.Cells(i, j).Value, Integer)
                                                        Exit For
                                                    End If
                                                Catch ex As Exception
                                                End Try
                                            Next
                                            For j As Integer = 0 To oTable.Columns.Count - 1
                                                Dim ColName As String = ""
                                                Try
                                                    ' Columns are identified by their ColumnName custom
                                                    ' data, not by their header text. A column without
                                                    ' it throws or returns nothing, and it is ignored.
                                                    ColName = CType(oTable.Columns.Item(j), CellRange).GetCustomData("ColumnName")
                                                Catch ex As Exception
                                                End Try
                                                If ColName <> "" Then
                                                    Dim oModItem As HyDrawSystem.PropertySpec = Nothing
                                                    ' Lookup order is ModelData first, then DesignData,
                                                    ' then the symbol's ItemID. A name present in both
                                                    ' property sets therefore always takes the ModelData
                                                    ' value.
                                                    If ent.ModelData.PropertyExists(ColName) = True Then
                                                        oModItem = ent.ModelData.Item(ColName)
                                                    Else
                                                        If ent.DesignData.PropertyExists(ColName) = True Then
                                                            oModItem = ent.DesignData.Item(ColName)
                                                        Else
                                                            ' ITEMID comes from the symbol only when neither
                                                            ' property set defines it. In that case oModItem's
                                                            ' InternalName is ITEMID, which drives the assembly
                                                            ' branch below.
                                                            If ColName.ToUpperInvariant().Equals("ITEMID") Then
                                                                oModItem = ent.Symbol.ItemID
                                                            Else
                                                                If ColName.ToUpperInvariant() = "QTY" Or ColName.ToUpperInvariant() = "QUANTITY" Then
                                                                    ' A quantity column is never rewritten. It is only
                                                                    ' read, as before the columns, and then skipped
                                                                    ' like any other unknown column.
                                                                    Qty = CType(oTable.Cells(i, j).Value, Integer)
                                                                End If
                                                                ' Columns that have no matching property are left
                                                                ' unchanged. This also covers the quantity column
                                                                ' after its value has been read.
                                                                Continue For
                                                            End If
                                                        End If
                                                    End If
                                                    'At this point I have a defined valid columnname and an object from the ModelData
                                                    'Now I will compare and set all the value pairs for the component row
                                                    'to match with the values from the ModelData

                                                    If oModItem.InternalName.ToUpperInvariant = "ASSEMBLYID" Or oModItem.InternalName.ToUpperInvariant = "ITEMID" Then
                                                        'This is the first step for Components which support Assembly from ModelData with ItemID as 1st portion and Assembly ID as second portion

                                                        If ColName.ToUpperInvariant = "ITEMID" Then
                                                            'here we have a component which have Assembly ID within the ItemID SComponent Type with symbol owned Assembly ID definition
                                                            'Later we the same for the component types which do have the Assembly ID store in the Symbol ModelData propertyset
                                                            Dim Seperator As String = "."
                                                            ' A setting of 2 selects "-" as the separator
                                                            ' between assembly and item portions; any other
                                                            ' value keeps ".".
                                                            If drgSettings.ComponentItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.Dash Then Seperator = "-"
                                                            Dim TempItemID As String
                                                            Dim TempItemIDAssyID As String
                                                            Dim AssyQty As Integer
                                                            'at first we check if the model drawing has an assembly id defined
                                                            Try
                                                                ' Splits off the assembly prefix. For example,
                                                                ' "A1.12" with "." gives "A1". When the cell has no
                                                                ' separator, IndexOf returns -1, Remove throws, and
                                                                ' the prefix is treated as empty. An empty cell
                                                                ' value also lands here.
                                                                TempItemIDAssyID = oTable.Cells(i, j).Value.ToString.Remove(oTable.Cells(i, j).Value.ToString.IndexOf(Seperator))
                                                            Catch
                                                                TempItemIDAssyID = String.Empty
                                                            End Try
                                                            ' Continuing the example, "A1.12" yields the item
                                                            ' portion "12". Without a prefix, the whole cell
                                                            ' text is used as the item portion.
                                                            If TempItemIDAssyID <> String.Empty Then
                                                                'The deal is I have an assembly within the model table for the component
                                                                'Split for the 2nd part for the pure ItemID value
                                                                TempItemID = oTable.Cells(i, j).Value.ToString.Replace(TempItemIDAssyID & Seperator, "")
                                                            Else
                                                                'just set the value as is, no splitting needed
                                                                TempItemID = If(oTable.Cells(i, j).Value, "")
                                                            End If
                                                            ' The property found is the component's own assembly
                                                            ' ID, so only the prefix is compared. The item
                                                            ' portion kept from the cell is reused unchanged.
                                                            If oModItem.InternalName.ToUpperInvariant = "ASSEMBLYID" Then
                                                                'assembly delivered from the symbol which do belong to the specific component
                                                                'Now compare

                                                                If Not TempItemIDAssyID.ToUpperInvariant = oModItem.Value.ToUpperInvariant And Not oModItem.Value = "" Then
                                                                    ' For example, a model assembly "B2" against cell
                                                                    ' "A1.12" is written as "B2.12".
                                                                    Call SetCustomData(oTable, i, j, "ITEMID", oModItem.Value & Seperator & TempItemID, oModItem.Datatype)
                                                                Else
                                                                    ' This branch is reached when the model assembly is
                                                                    ' empty or matches the cell prefix. Only a leftover
                                                                    ' prefix, such as cell "A1.12" with an empty model
                                                                    ' value, is stripped, giving "12".
                                                                    If Not TempItemIDAssyID.ToUpperInvariant = oModItem.Value.ToUpperInvariant Then
                                                                        Call SetCustomData(oTable, i, j, "ITEMID", TempItemID, oModItem.Datatype)
                                                                    End If
                                                                End If
                                                            Else
                                                                ' The item ID comes from a symbol that belongs to an
                                                                ' assembly. Before the cell is rebuilt, the row's
                                                                ' assembly quantity is located, because it decides
                                                                ' which part of the model value is used.
                                                                If oModItem.InternalName.ToUpperInvariant = "ITEMID" Then
                                                                    'item id delivered from the symbol which is part in the assemblies of the specific component
                                                                    Dim TempColName As String
                                                                    ''get 1st Column
                                                                    For col As Integer = 0 To oTable.Columns.Count - 1
                                                                        Dim ContinueLoop As Boolean = True
                                                                        Try
                                                                            ' Scans the same row for the first QTY or QUANTITY
                                                                            ' column. Columns without a name, and unparsable
                                                                            ' quantities, throw and are passed over, so AssyQty
                                                                            ' keeps its earlier value.
                                                                            TempColName = CType(oTable.Columns.Item(col), CellRange).GetCustomData("ColumnName")
                                                                            If TempColName.ToUpperInvariant = "QTY" Or TempColName.ToUpperInvariant = "QUANTITY" Then
                                                                                AssyQty = Integer.Parse(oTable.Cells(i, col).Value)
                                                                                Exit For
                                                                            End If
                                                                        Catch ex As Exception
                                                                            ContinueLoop = False
                                                                        End Try
                                                                    Next
                                                                    ' A non-empty assembly ID for this component makes
                                                                    ' the multi-quantity branch skip the first segment
                                                                    ' of the model value.
                                                                    Dim tempID As String = SymbolProp.GetAssemblyID(objID)
                                                                    ' With a quantity above 1, only one segment of the
                                                                    ' model value is kept, rather than the full value.
                                                                    If AssyQty > 1 Then
                                                                        Dim tempValue As String
                                                                        'Behandlung eines ZusammenbauBausteins als Collection aus mehreren Bausteinen
                                                                        If tempID <> "" Then
                                                                            ' Drops everything up to and including the first
                                                                            ' separator. For example, "X.7.3" becomes "7.3".
                                                                            ' When there is no separator, IndexOf gives -1, the
                                                                            ' start index is 0, and the whole value is kept.
                                                                            Dim TempAssyString As String = oModItem.Value.ToString.Substring(oModItem.Value.ToString.IndexOf(Seperator) + 1)
                                                                            Try
                                                                                ' Keeps the part before the next separator, so "7.3"
                                                                                ' gives "7". If no separator remains, Remove throws
                                                                                ' and the full remainder is used.
                                                                                tempValue = TempAssyString.ToString.Remove(TempAssyString.IndexOf(Seperator))
                                                                            Catch ex As Exception
                                                                                tempValue = TempAssyString.ToString()
                                                                            End Try
                                                                        Else
                                                                            'Value aus Modell
                                                                            Try
                                                                                ' Without an assembly ID, the leading segment is
                                                                                ' used instead, so "7.3" gives "7" and "7" stays
                                                                                ' "7".
                                                                                tempValue = oModItem.Value.ToString.Remove(oModItem.Value.ToString.IndexOf(Seperator))
                                                                            Catch ex As Exception
                                                                                tempValue = oModItem.Value.ToString()
                                                                            End Try
                                                                        End If
                                                                        ' When the cell had an assembly prefix, it is
                                                                        ' preserved. For example, prefix "A1" and segment
                                                                        ' "7" are written as "A1.7".
                                                                        If Not TempItemID.ToUpperInvariant = oModItem.Value.ToUpperInvariant And Not TempItemIDAssyID = "" Then
                                                                            Call SetCustomData(oTable, i, j, "ITEMID", TempItemIDAssyID & Seperator & tempValue, oModItem.Datatype)
                                                                        Else
                                                                            ' Without a prefix, the bare segment replaces the
                                                                            ' cell text whenever the uppercased item portion
                                                                            ' differs from it.
                                                                            If Not TempItemID.ToUpperInvariant = tempValue Then
                                                                                Call SetCustomData(oTable, i, j, "ITEMID", tempValue, oModItem.Datatype)
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        'Einzelbaustein verwendet
                                                                        If tempID <> "" Then
                                                                            ' Single-use component inside an assembly: the
                                                                            ' cell's own prefix is kept and the full model value
                                                                            ' is appended. For example, "A1" and "12" give
                                                                            ' "A1.12".
                                                                            If Not TempItemID.ToUpperInvariant = oModItem.Value.ToUpperInvariant And Not TempItemIDAssyID = "" Then
                                                                                Call SetCustomData(oTable, i, j, "ITEMID", TempItemIDAssyID & Seperator & oModItem.Value, oModItem.Datatype)
                                                                            Else
                                                                                ' No prefix exists in the cell, so the model value
                                                                                ' is written as is whenever it differs from the item
                                                                                ' portion.
                                                                                If Not TempItemID.ToUpperInvariant = oModItem.Value.ToUpperInvariant Then
                                                                                    Call SetCustomData(oTable, i, j, "ITEMID", oModItem.Value, oModItem.Datatype)
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            'If no assembly is defined and one Item for teh Component is defined and is taken from symbol modelData the ItemID  in the ModelTable was never set
                                                                            'hence the default assembly ID is teh components name
                                                                            'so here we simply add the Assembly portion

                                                                            If Not TempItemID.ToUpperInvariant = oModItem.Value.ToUpperInvariant Then
                                                                                ' The full model value replaces the item portion.
                                                                                ' Any assembly prefix that was in the cell is
                                                                                ' dropped.
                                                                                Call SetCustomData(oTable, i, j, "ITEMID", oModItem.Value, oModItem.Datatype)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                            ' Every ITEMID column handled for a selected
                                                            ' component marks the row, whether or not a cell was
                                                            ' actually rewritten.
                                                            gotErr = True
                                                        End If
                                                    Else
                                                        ' The property was found under the column name but
                                                        ' carries a different internal name, so the column
                                                        ' is left as it is.
                                                        If oModItem.InternalName.ToUpperInvariant() <> ColName.ToUpperInvariant() Then
                                                            Continue For
                                                        Else
                                                            ' A null cell is replaced by an empty string so that
                                                            ' the uppercase comparisons below cannot fail on it.
                                                            If oTable.Cells(i, j).Value Is Nothing Then oTable.Cells(i, j).Value = ""
                                                            Dim oCellValue As String = oModItem.Value
                                                            If oModItem.Datatype = HyDrawSystem.PropertySpec.EnumDataType.DOUBLE Then
                                                                If Not oModItem.Value.Trim = "" Then
                                                                    ' Relies on implicit conversion in the current
                                                                    ' culture. For example, a value of "2.5" with Qty 4
                                                                    ' gives "10". A blank value is left unscaled and
                                                                    ' stays blank.
                                                                    oCellValue = oModItem.Value * Qty
                                                                End If
                                                            End If
                                                            Dim CellExists As Boolean = False
                                                            Dim SystemColumnName As String
                                                            If oModItem.Name.Contains("{") Then
                                                                ' Builds the text as displayed with its unit. For
                                                                ' example, value "10" and name "Flow {l/min}" give
                                                                ' "10 (l/min)". The unit is taken from the last
                                                                ' brace onward.
                                                                SystemColumnName = oCellValue & " " & oModItem.Name.Remove(0, oModItem.Name.LastIndexOf("{"))
                                                                SystemColumnName = SystemColumnName.Replace("{", "(")
                                                                SystemColumnName = SystemColumnName.Replace("}", ")")
                                                            Else
                                                                SystemColumnName = oCellValue
                                                            End If
                                                            ' A cell counts as current if it matches either the
                                                            ' bare value or the value with its unit, ignoring
                                                            ' case.
                                                            If oTable.Cells(i, j).Value.ToUpperInvariant <> oCellValue.ToUpperInvariant Then
                                                                If oTable.Cells(i, j).Value.ToUpperInvariant <> SystemColumnName.ToUpperInvariant Then
                                                                    ' The cell matches neither form, so it is rewritten.
                                                                    ' The raw, unscaled model value is what gets passed
                                                                    ' on.
                                                                    Call SetCustomData(oTable, i, j, oModItem.InternalName.ToUpperInvariant(), oModItem.Value, oModItem.Datatype)
                                                                    gotErr = True
                                                                    Continue For
                                                                Else
                                                                    CellExists = True
                                                                End If
                                                            Else
                                                                CellExists = True
                                                            End If
                                                            ' The visible text is already correct, but the
                                                            ' hidden custom data may still be stale, so it is
                                                            ' checked separately.
                                                            If CellExists Then
                                                                Dim tempValue As String = ""
                                                                Try
                                                                    ' A cell that has never stored this key throws here.
                                                                    ' The exception is swallowed, and such a cell is
                                                                    ' neither updated nor counted as changed.
                                                                    tempValue = CType(oTable.Cells(i, j), CellRange).GetCustomData(oModItem.InternalName.ToUpperInvariant)
                                                                    If tempValue.ToUpperInvariant <> oModItem.Value.ToUpperInvariant Then
                                                                        CType(oTable.Cells(i, j), CellRange).SetCustomData(oModItem.InternalName.ToUpperInvariant(), oModItem.Value)
                                                                        CType(oTable.Cells(i, j), CellRange).SetCustomData("DATATYPE", oModItem.Datatype)
                                                                        ' Colour index 0 is also recorded as CellColor
                                                                        ' custom data, so the cell's stored state matches
                                                                        ' its displayed colour.
                                                                        CType(oTable.Cells(i, j), CellRange).ContentColor = Color.FromColorIndex(ColorMethod.ByAci, 0)
                                                                        CType(oTable.Cells(i, j), CellRange).SetCustomData("CellColor", 0)
                                                                        gotErr = True
                                                                        Continue For
                                                                    End If
                                                                Catch ex As Exception

                                                                End Try
                                                            End If
                                                        End If
                                                    End If
                                                Else

                                                End If
                                            Next
                                            If gotErr Then

                                                ' The flag is stored on the whole row, which lets
                                                ' changed rows be found later without comparing
                                                ' individual cells again.
                                                CType(oTable.Rows.Item(i), CellRange).SetCustomData("IsChanged", "True")
                                            End If
                                            gotErr = gotErr Or wTableChanged
                                        End If
                                    Next
                                End If
                            Next
                            If gotErr Then

                                ' The application name has to exist in the drawing's registered
                                ' application table before XData naming it can be assigned.
                                ' Otherwise, AutoCAD rejects the assignment.
                                Call RegisterXDataApp(oActiveDoc, oTransaction, "VESTHyDrawPortsList")
                                'Define the xData to add
                                Dim rb As New ResultBuffer
                                ' The first entry of XData must be the registered application
                                ' name. The second value, False, is stored under a real-number
                                ' code.
                                rb.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawPortsList"))
                                rb.Add(New TypedValue(DxfCode.ExtendedDataReal, False))
                                'Then add the values
                                oTable.XData = rb
                            End If
                        End If
                    Next
                    ' Reached only if every table was processed without an exception. Only at this
                    ' point do all the cell and XData changes become permanent.
                    oTransaction.Commit()
                Catch ex As System.Exception
                    ' Any failure, including a late-bound member missing on a component, discards
                    ' all edits to all tables without reporting anything.
                    oTransaction.Abort()
                Finally
                    ' The transaction is disposed before the document lock is released, so no open
                    ' transaction outlives the lock.
                    oTransaction.Dispose()
                    myDocLock.Dispose()
                End Try


            End If
        End If
    End Sub

End Class
