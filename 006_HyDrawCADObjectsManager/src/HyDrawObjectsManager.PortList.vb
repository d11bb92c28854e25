Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms

Imports HyDrawSystem

Imports ACSM = Autodesk.AutoCAD.Customization
Imports ACWin = Autodesk.AutoCAD.Windows
Imports ACEDBRX = Autodesk.AutoCAD.DatabaseServices
Imports ACEINPUT = Autodesk.AutoCAD.EditorInput
Imports ACWND = Autodesk.AutoCAD.Windows
Imports ACPW = Autodesk.AutoCAD.PlottingServices
Imports ACGEO = Autodesk.AutoCAD.Geometry
Imports ACCOLOR = Autodesk.AutoCAD.Colors
Imports ACDB = Autodesk.AutoCAD.DatabaseServices
Imports ACEM = Autodesk.AutoCAD.EditorInput
Imports ACRU = Autodesk.AutoCAD.Runtime
Imports ACAP = Autodesk.AutoCAD.ApplicationServices

Imports HyDrawCAD_Connections

Partial Public Class HyDrawObjectsManager
    Implements ACRU.IExtensionApplication

    ''' <summary>
    ''' Marks every row of every parts-list table whose Handle custom data refers to the erased
    ''' component. A row's Handle data is a semicolon-separated list of keys. The key searched for
    ''' is "KEY" + oHandle + "_" + AccNameID, or "KEY_SYS" + AccNameID when oHandle is Nothing. A
    ''' matched row gets IsErased = "True". If every key in the row matched, all of the row's
    ''' tracked cells are recoloured; if only some matched, only the quantity cell is.
    ''' </summary>
    Public Shared Sub UpdatePartListTableForErased(oHandle As String, AccNameID As String)
        ' Works only on the active document; its editor does the selection and its database
        ' supplies the transaction.
        Dim acadApp As ACAP.Document = ACAP.Core.Application.DocumentManager.MdiActiveDocument

        Dim sel As ACEINPUT.SelectionSet
        Dim OID As ACDB.ObjectId()
        Dim ID As ACDB.ObjectId

        Dim orgTypedVal(0) As ACDB.TypedValue
        ' Filters on the XData application name, so SelectAll returns only entities tagged with
        ' the parts-list app. Anything returned that is not a Table is skipped further down.
        orgTypedVal.SetValue(New ACDB.TypedValue(ACDB.DxfCode.ExtendedDataRegAppName, "VESTHyDrawPartsList"), 0)
        Dim SelFilter As ACEINPUT.SelectionFilter = New ACEINPUT.SelectionFilter(orgTypedVal)
        Dim SelRes As ACEINPUT.PromptSelectionResult = acadApp.Editor.SelectAll(SelFilter)

        sel = SelRes.Value
        ' When nothing matches, SelectAll gives a non-OK status and the method returns without
        ' starting a transaction.
        If SelRes.Status <> ACEINPUT.PromptStatus.OK Then Return
        If sel Is Nothing Then
            Exit Sub
        End If

        ' One transaction covers all tables, so every row flag and colour change is committed
        ' together or not at all; Using disposes it after Commit or Abort.
        Using Trans As ACDB.Transaction = acadApp.Database.TransactionManager.StartTransaction
            Try
                OID = sel.GetObjectIds

                ' Iterate through the Selectionset object
                For Each ID In OID
                    Dim oEnt As ACDB.Entity
                    ' Opened for read; the table is upgraded to write only when a row actually
                    ' matches.
                    oEnt = Trans.GetObject(ID, ACDB.OpenMode.ForRead)
                    If Not TypeOf oEnt Is ACDB.Table Then
                        Continue For
                    End If
                    Dim oTable As ACDB.Table = oEnt
                    For i As Integer = 0 To oTable.Rows.Count - 1
                        Dim cellOK As Boolean = True
                        Dim oArrayHandles As String
                        ' A row whose Handle data cannot be read makes GetCustomData throw, and
                        ' cellOK keeps that row out of the matching below.
                        Try
                            oArrayHandles = CStr(oTable.Rows(i).GetCustomData("Handle"))
                        Catch ex As Exception
                            cellOK = False
                        End Try

                        If cellOK = True Then
                            ' This counts how many of the row's keys match, and
                            ' the count is later compared with the total number of keys. Example:
                            ' Handle "KEY1A_P;KEY2B_P" with oHandle "1A" and AccNameID "p" gives a
                            ' count of 1 of 2, which is a partial match, so only the quantity cell
                            ' changes colour.
                            Dim iMatchedKeys As Integer = 0
                            For Each oArray As String In oArrayHandles.Split(";")
                                ' A Nothing handle selects the system-key form, which holds only
                                ' the AccNameID.
                                If oHandle Is Nothing = True Then
                                    If oArray.ToUpperInvariant = "KEY_SYS" & AccNameID.ToUpperInvariant Then
                                        iMatchedKeys += 1
                                    End If
                                Else
                                    ' The key is upper-cased before the compare, and AccNameID is
                                    ' upper-cased too, but the handle part is used exactly as
                                    ' passed in.
                                    If oArray.ToUpperInvariant = "KEY" & oHandle & "_" & AccNameID.ToUpperInvariant Then
                                        iMatchedKeys += 1
                                    End If
                                End If
                            Next

                            If iMatchedKeys > 0 Then
                                ' Must come before the first SetCustomData, because the table was
                                ' opened for read.
                                oTable.UpgradeOpen()
                                oTable.Rows(i).SetCustomData("IsErased", "True")
                                'Color Red
                                If iMatchedKeys = oArrayHandles.Split(";").Length Then
                                    For j As Integer = 0 To oTable.Columns.Count - 1
                                        ' Empty cells, and cells that never received CellColor
                                        ' custom data, keep their colour.
                                        If oTable.Cells(i, j).Value Is Nothing Then Continue For
                                        Dim oContent As ACDB.CellContent = oTable.Cells(i, j).Contents(0)
                                        If oTable.Cells(i, j).GetCustomData("CellColor") Is Nothing = True Then Continue For

                                        Dim oCellColor As Integer = CInt(oTable.Cells(i, j).GetCustomData("CellColor"))
                                        ' Records the cell's current colour index as CellColor
                                        ' only when it differs both from the stored value and from
                                        ' the colour of cell (0,0). This keeps the last normal
                                        ' colour rather than a flag colour.
                                        If oContent.ContentColor.ColorIndex <> oCellColor And oTable.Cells(0, 0).Contents(0).ContentColor.ColorIndex <> oCellColor Then
                                            oTable.Cells(i, j).SetCustomData("CellColor", oContent.ContentColor.ColorIndex)
                                        End If

                                        ' The flag colour is chosen against cell (0,0). It is
                                        ' normally red, but white when cell (0,0) is already red,
                                        ' so flagged cells stay different from that cell.
                                        If oTable.Cells(0, 0).Contents(0).ContentColor = ACCOLOR.Color.FromColor(System.Drawing.Color.Red) Then
                                            oContent.ContentColor = ACCOLOR.Color.FromColor(System.Drawing.Color.White)
                                        Else
                                            oContent.ContentColor = ACCOLOR.Color.FromColor(System.Drawing.Color.Red)
                                        End If
                                    Next
                                Else
                                    ' Partial match: only the first column whose ColumnName custom
                                    ' data is "QTY" or "QUANTITY" (in any case) is recoloured.
                                    ' Columns without ColumnName data are passed over through
                                    ' cellOKColumn.
                                    For j As Integer = 0 To oTable.Columns.Count - 1
                                        Dim cellOKColumn As Boolean = True
                                        Dim oColumnName As String
                                        Try
                                            oColumnName = CStr(oTable.Columns(j).GetCustomData("ColumnName"))
                                        Catch ex As Exception
                                            cellOKColumn = False
                                        End Try

                                        If cellOKColumn = True Then
                                            If oColumnName.ToUpperInvariant = "QTY" Or oColumnName.ToUpperInvariant = "QUANTITY" Then
                                                Dim oContent As ACDB.CellContent = oTable.Cells(i, j).Contents(0)
                                                ' The colour change needs stored CellColor data, but
                                                ' the Exit For below ends the column search whether
                                                ' or not a colour was applied.
                                                If oTable.Cells(i, j).GetCustomData("CellColor") Is Nothing = False Then

                                                    Dim oCellColor As Integer = CInt(oTable.Cells(i, j).GetCustomData("CellColor"))
                                                    If oContent.ContentColor.ColorIndex <> oCellColor And oTable.Cells(0, 0).Contents(0).ContentColor.ColorIndex <> oCellColor Then
                                                        oTable.Cells(i, j).SetCustomData("CellColor", oContent.ContentColor.ColorIndex)
                                                    End If

                                                    If oTable.Cells(0, 0).Contents(0).ContentColor = ACCOLOR.Color.FromColor(System.Drawing.Color.Red) Then
                                                        oContent.ContentColor = ACCOLOR.Color.FromColor(System.Drawing.Color.White)
                                                    Else
                                                        oContent.ContentColor = ACCOLOR.Color.FromColor(System.Drawing.Color.Red)
                                                    End If
                                                End If

                                                Exit For

                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                Next
                ' Reached only if no call in the loop threw.
                Trans.Commit()
            Catch ex As Exception
                ' Any exception rolls back every table touched in this call.
                Trans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Pushes one changed symbol property into the port-list tables. For each table tagged with the
    ''' ports-list XData, it looks at rows whose Handle data contains oSymbolHandle and skips rows
    ''' flagged as erased. It writes into the column the property maps to, flags the row IsChanged,
    ''' caches the row index in the document UserData, and rewrites the table XData. At most one row
    ''' per table is updated.
    ''' </summary>
    Private Shared Sub UpdatePortListTable(oSymbolHandle As String, oProp As PropertySpec, ItemChanged As String)
        Dim acadApp As ACAP.Document = ACAP.Core.Application.DocumentManager.MdiActiveDocument

        ' Used only to read the symbol's current assembly ID when ItemID changes.
        Dim oSymbolProp As New HyDrawCAD_InsertSymbol.SymbolProperty(acadApp)
        ' Reloaded on every call, so the ID separator always follows the drawing's current
        ' settings.
        drgSettings = HyDrawCAD2022_Utility.CUtility.ReadData(acadApp)

        Dim sel As ACEINPUT.SelectionSet
        Dim OID As ACDB.ObjectId()
        Dim ID As ACDB.ObjectId

        Dim orgTypedVal(0) As ACDB.TypedValue
        orgTypedVal.SetValue(New ACDB.TypedValue(ACDB.DxfCode.ExtendedDataRegAppName, "VESTHyDrawPortsList"), 0)
        Dim SelFilter As ACEINPUT.SelectionFilter = New ACEINPUT.SelectionFilter(orgTypedVal)
        Dim SelRes As ACEINPUT.PromptSelectionResult = acadApp.Editor.SelectAll(SelFilter)

        sel = SelRes.Value
        If SelRes.Status <> ACEINPUT.PromptStatus.OK Then Return
        If sel Is Nothing Then
            Exit Sub
        End If

        ' The transaction and the document lock are created by hand and released in the Finally
        ' block, the transaction first and then the lock.
        Dim Trans As ACDB.Transaction = acadApp.Database.TransactionManager.StartTransaction
        ' Locks the document with ProtectedAutoWrite, so the table edits below can be written to
        ' its database.
        Dim acDocLock As ACAP.DocumentLock = acadApp.LockDocument(ACAP.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Dim hashHandle As New Hashtable
        Try
            OID = sel.GetObjectIds

            ' Iterate through the Selectionset object
            For Each ID In OID
                Dim oEnt As ACDB.Entity
                oEnt = Trans.GetObject(ID, ACDB.OpenMode.ForRead)
                If Not TypeOf oEnt Is ACDB.Table Then
                    Continue For
                End If

                Dim oTable As ACDB.Table = oEnt
                ' Upgraded at once, because any row of the table may be written.
                oTable.UpgradeOpen()
                Dim IsItemChanged As Boolean = False
                Dim SymbolRowNo As Integer
                Try
                    ' The UserData key is the symbol handle followed by the table's handle value.
                    ' It holds the row index last changed for that symbol in that table. A missing
                    ' key, or a value that fails to convert, gives -1, which means a normal scan
                    ' from row 0.
                    If acadApp.UserData(oSymbolHandle & oTable.Handle.Value.ToString) Is Nothing = True Then
                        SymbolRowNo = -1
                    Else
                        SymbolRowNo = CType(acadApp.UserData(oSymbolHandle & oTable.Handle.Value.ToString), Integer)
                    End If
                Catch ex As Exception
                    SymbolRowNo = -1
                End Try

                For i As Integer = 0 To oTable.Rows.Count - 1
                    'For Performance Enhancement, that is if cell is new Symbol added
                    'For multiple instance faster
                    If SymbolRowNo <> -1 Then
                        ' With a cached index, the first pass examines that row. Example: a cached
                        ' value of 5 makes the first row examined row 5. If that row is not
                        ' used, the scan restarts from row 0.
                        If SymbolRowNo >= 0 AndAlso SymbolRowNo < oTable.Rows.Count - 1 Then
                            i = SymbolRowNo
                            SymbolRowNo = -2
                        Else
                            i = 0
                            SymbolRowNo = -1
                        End If
                    End If

                    Dim CellOK As Boolean = True
                    Dim oHandles As String
                    Try
                        oHandles = CStr(oTable.Rows(i).GetCustomData("Handle"))
                    Catch ex As Exception
                        CellOK = False
                    End Try

                    If CellOK = True Then
                        Dim IsErased As String
                        Try
                            ' Missing IsErased data counts as "False". Rows flagged "True" are
                            ' never updated.
                            IsErased = CStr(oTable.Rows(i).GetCustomData("IsErased"))
                        Catch ex As Exception
                            IsErased = "False"
                        End Try
                        If IsErased.ToUpperInvariant = "TRUE" Then Continue For

                        ' Each ";"- or ","-separated key of the Handle string, with any "KEY" marker
                        ' removed, is compared with the symbol's handle.
                        If Array.Exists(oHandles.ToUpperInvariant.Replace("KEY", "").Split(";"c, ","c), Function(h As String) h.Trim = oSymbolHandle) Then
                            For j As Integer = 0 To oTable.Columns.Count - 1
                                Dim cellOKColumn As Boolean = True
                                Dim oColumnName As String

                                Try
                                    oColumnName = CStr(oTable.Columns(j).GetCustomData("ColumnName"))
                                Catch ex As Exception
                                    cellOKColumn = False
                                End Try

                                If cellOKColumn = True Then
                                    ' Assembly and item IDs share the one ITEMID column, as
                                    ' assembly + separator + item. Every other property is written
                                    ' to the column whose ColumnName equals its InternalName.
                                    If oProp.InternalName.ToUpperInvariant = "ASSEMBLYID" Or oProp.InternalName.ToUpperInvariant = "ITEMID" Then
                                        If oColumnName.ToUpperInvariant = "ITEMID" Then
                                            'Assembly ID separator
                                            Dim AssemblyID_Separator As String = "."
                                            ' The separator is "." unless the drawing settings
                                            ' choose Dash.
                                            If drgSettings.ComponentItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.Dash Then
                                                AssemblyID_Separator = "-"
                                            End If
                                            Dim CellAssemblyIDValue As String
                                            Try
                                                ' The assembly part is the text before the first
                                                ' separator. With no separator, IndexOf returns -1,
                                                ' Remove throws, and the assembly part becomes
                                                ' empty. Example: "A1.12" gives "A1", while "12"
                                                ' gives "".
                                                CellAssemblyIDValue = oTable.Cells(i, j).Value.ToString.Remove(oTable.Cells(i, j).Value.ToString.IndexOf(AssemblyID_Separator))
                                            Catch ex As Exception
                                                CellAssemblyIDValue = String.Empty
                                            End Try
                                            Dim CellItemIDValue As String
                                            If CellAssemblyIDValue <> String.Empty = True Then
                                                ' Strips "assembly + separator" to leave the item
                                                ' part, so "A1.12" gives "12". Only the leading
                                                ' prefix is removed.
                                                CellItemIDValue = oTable.Cells(i, j).Value.ToString.Substring(CellAssemblyIDValue.Length + AssemblyID_Separator.Length)
                                            Else
                                                CellItemIDValue = oTable.Cells(i, j).Value
                                            End If

                                            'Assembly ID Different
                                            If oProp.InternalName.ToUpperInvariant = "ASSEMBLYID" Then
                                                ' A new, non-empty assembly that differs in any way
                                                ' other than case rebuilds the cell: "A1.12" with
                                                ' the new value "B2" becomes "B2.12". An empty new
                                                ' value writes the item alone, so "A1.12" becomes
                                                ' "12".
                                                If CellAssemblyIDValue.ToUpperInvariant <> oProp.Value.ToUpperInvariant And oProp.Value <> "" = True Then
                                                    SetCustomData(oTable, i, j, "ITEMID", oProp.Value & AssemblyID_Separator & CellItemIDValue, CInt(oProp.Datatype))
                                                ElseIf CellAssemblyIDValue.ToUpperInvariant <> oProp.Value.ToUpperInvariant = True Then
                                                    SetCustomData(oTable, i, j, "ITEMID", CellItemIDValue, CInt(oProp.Datatype))
                                                End If

                                            ElseIf oProp.InternalName.ToUpperInvariant = "ITEMID" Then
                                                'For item Id if the Same AssemblyID in incremental mode need to take in consideration
                                                'Take the quantity value either 1, 2, so on....
                                                Dim CurrentQuantityValue As Integer
                                                ' Finds the quantity column in the same row. A parse
                                                ' failure is caught and leaves CurrentQuantityValue
                                                ' at 0, which takes the single-quantity branch
                                                ' below.
                                                For k As Integer = 0 To oTable.Columns.Count - 1
                                                    Dim cellOKColumnQtyDetect As Boolean = True
                                                    Dim oColumnNameQtyDetect As String

                                                    Try
                                                        oColumnNameQtyDetect = CStr(oTable.Columns(k).GetCustomData("ColumnName"))
                                                        If oColumnNameQtyDetect.ToUpperInvariant = "QTY" Or oColumnNameQtyDetect.ToUpperInvariant = "QUANTITY" Then
                                                            CurrentQuantityValue = Integer.Parse(oTable.Cells(i, k).Value)
                                                            Exit For
                                                        End If
                                                    Catch ex As Exception
                                                        cellOKColumnQtyDetect = False
                                                    End Try
                                                Next
                                                'Reload Component Item ID
                                                Dim oSymbolID As ACDB.ObjectId = ActiveDWGDocument.Database.GetObjectId(False, New ACDB.Handle(CLng(oSymbolHandle)), 0)

                                                ' The symbol's own assembly ID, not the cell text,
                                                ' decides whether the new value carries an assembly
                                                ' prefix.
                                                Dim AssemblyID_symbol As String = oSymbolProp.GetAssemblyID(oSymbolID)

                                                ' With a quantity above 1, only the first item
                                                ' segment of the new value is kept. Example with
                                                ' ".": if the symbol has an assembly, "A1.3.4" gives
                                                ' changedValue "3.4" and then "3". With no
                                                ' separator, IndexOf + 1 is 0, so the whole value is
                                                ' kept.
                                                If CurrentQuantityValue > 1 Then
                                                    Dim CellOldFirstValue As String
                                                    If AssemblyID_symbol <> "" = True Then
                                                        Dim changedValue As String = oProp.Value.ToString.Substring(oProp.Value.ToString.IndexOf(AssemblyID_Separator) + 1)
                                                        Try
                                                            CellOldFirstValue = changedValue.ToString.Remove(changedValue.IndexOf(AssemblyID_Separator))
                                                        Catch ex As Exception
                                                            CellOldFirstValue = changedValue.ToString
                                                        End Try
                                                    Else
                                                        Try
                                                            ' With no assembly on the symbol, the text before
                                                            ' the first separator is taken: "3.4" gives "3", and
                                                            ' a value without a separator is used whole.
                                                            CellOldFirstValue = oProp.Value.ToString.Remove(oProp.Value.ToString.IndexOf(AssemblyID_Separator))
                                                        Catch ex As Exception
                                                            CellOldFirstValue = oProp.Value.ToString
                                                        End Try
                                                    End If

                                                    'Assembly ID Different
                                                    If CellItemIDValue.ToUpperInvariant <> oProp.Value.ToUpperInvariant = True And CellAssemblyIDValue <> "" = True Then
                                                        ' If the cell has an assembly, it is kept and the
                                                        ' first item is appended: "A1.2" becomes "A1.3".
                                                        SetCustomData(oTable, i, j, "ITEMID", CellAssemblyIDValue & AssemblyID_Separator & CellOldFirstValue, CInt(oProp.Datatype))
                                                    ElseIf CellItemIDValue.ToUpperInvariant <> CellOldFirstValue = True Then
                                                        ' Here the upper-cased cell item is compared with
                                                        ' CellOldFirstValue as it stands, and the bare first
                                                        ' item is written.
                                                        SetCustomData(oTable, i, j, "ITEMID", CellOldFirstValue, CInt(oProp.Datatype))
                                                    End If
                                                Else
                                                    ' For a single quantity, the cell's assembly is kept
                                                    ' as a prefix only when both the symbol and the cell
                                                    ' have one; otherwise the new value is written bare.
                                                    If AssemblyID_symbol <> "" = True Then
                                                        If CellItemIDValue.ToUpperInvariant <> oProp.Value.ToUpperInvariant = True And CellAssemblyIDValue <> "" = True Then
                                                            SetCustomData(oTable, i, j, "ITEMID", CellAssemblyIDValue & AssemblyID_Separator & oProp.Value, CInt(oProp.Datatype))
                                                        ElseIf CellItemIDValue.ToUpperInvariant <> oProp.Value.ToUpperInvariant = True Then
                                                            SetCustomData(oTable, i, j, "ITEMID", oProp.Value, CInt(oProp.Datatype))
                                                        End If
                                                    Else
                                                        If CellItemIDValue.ToUpperInvariant <> oProp.Value.ToUpperInvariant = True Then
                                                            SetCustomData(oTable, i, j, "ITEMID", oProp.Value, CInt(oProp.Datatype))
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            ' Reached after any pass over the ITEMID column, even
                                            ' when nothing was written, so the row is flagged. The
                                            ' column scan stops there.
                                            IsItemChanged = True
                                            Exit For
                                        End If
                                    Else
                                        ' Declared inside the loop without an initialiser, so VB
                                        ' keeps its value between columns. It holds the row
                                        ' quantity only after the quantity column has been passed;
                                        ' before that it is 0. A non-numeric quantity makes CInt
                                        ' throw, which aborts the whole transaction.
                                        Dim CellQuantityValue As Integer
                                        If oColumnName.ToUpperInvariant = "QTY" Or oColumnName.ToUpperInvariant = "QUANTITY" Then
                                            CellQuantityValue = CInt(oTable.Cells(i, j).Value)
                                        End If

                                        If oProp.InternalName.ToUpperInvariant = oColumnName.ToUpperInvariant Then
                                            ' Gives an empty cell "" so the ToUpperInvariant
                                            ' compares below have a string to work on.
                                            If oTable.Cells(i, j).Value Is Nothing = True Then oTable.Cells(i, j).Value = ""
                                            Dim CellNewValue As String = oProp.Value
                                            If oProp.Datatype = PropertySpec.EnumDataType.Float Then
                                                If oProp.Value.Trim = "" = False Then
                                                    ' Float properties are shown as the per-unit value
                                                    ' times the row quantity: "2.5" with quantity 4
                                                    ' shows "10".
                                                    CellNewValue = (CDbl(oProp.Value) * CellQuantityValue)
                                                End If
                                            End If

                                            Dim CellValueIsChanged As Boolean = False
                                            Dim CellNewValueUnit As String
                                            ' The unit is the property Name from its last "{"
                                            ' onward, with braces turned into parentheses. Name
                                            ' "Weight {kg}" and value "10" give "10 (kg)".
                                            If oProp.Name.Contains("{") = True Then
                                                CellNewValueUnit = CellNewValue & " " & oProp.Name.Remove(0, oProp.Name.LastIndexOf("{"))
                                                CellNewValueUnit = CellNewValueUnit.Replace("{", "(")
                                                CellNewValueUnit = CellNewValueUnit.Replace("}", ")")
                                            Else
                                                CellNewValueUnit = CellNewValue
                                            End If

                                            ' The cell is rewritten only when its text matches
                                            ' neither the bare new value nor the value with its
                                            ' unit. SetCustomData receives the unscaled
                                            ' oProp.Value and the datatype.
                                            If oTable.Cells(i, j).Value.ToUpperInvariant <> CellNewValue.ToUpperInvariant Then
                                                If oTable.Cells(i, j).Value.ToUpperInvariant <> CellNewValueUnit.ToUpperInvariant Then
                                                    SetCustomData(oTable, i, j, oProp.InternalName.ToUpperInvariant, oProp.Value, CInt(oProp.Datatype))
                                                    IsItemChanged = True
                                                    Exit For
                                                Else
                                                    CellValueIsChanged = True
                                                End If
                                            Else
                                                CellValueIsChanged = True
                                            End If

                                            ' The displayed text already matches, so the value
                                            ' stored under the property's custom-data key is
                                            ' checked instead. A difference stores the value and
                                            ' DATATYPE, sets the content colour to ACI 0 and
                                            ' CellColor to 0, and flags the row. Missing custom
                                            ' data throws, and the column scan then ends with the
                                            ' row unflagged.
                                            If CellValueIsChanged Then
                                                Dim CellSymbolHandle As String = ""
                                                Try
                                                    CellSymbolHandle = CStr(oTable.Cells(i, j).GetCustomData(oProp.InternalName.ToUpperInvariant))
                                                    If CellSymbolHandle.ToUpperInvariant <> oProp.Value.ToUpperInvariant Then
                                                        'Need to turn on when value changed
                                                        oTable.Cells(i, j).SetCustomData(oProp.InternalName.ToUpperInvariant, oProp.Value)
                                                        oTable.Cells(i, j).SetCustomData("DATATYPE", oProp.Datatype)
                                                        oTable.Cells(i, j).ContentColor = ACCOLOR.Color.FromColorIndex(ACCOLOR.ColorMethod.ByAci, 0)
                                                        oTable.Cells(i, j).SetCustomData("CellColor", 0)
                                                        IsItemChanged = True
                                                        Exit For
                                                    End If
                                                Catch ex As Exception
                                                    Exit For
                                                End Try
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                            If IsItemChanged = True Then
                                ' Marks the row, then caches its index under the same UserData key
                                ' read above. Remove before Add replaces any earlier entry, since
                                ' Add on an existing key throws.
                                oTable.Rows(i).SetCustomData("IsChanged", "True")
                                'Update UserData
                                Try
                                    ActiveDWGDocument.UserData.Remove(oSymbolHandle & oTable.Handle.Value.ToString)
                                    ActiveDWGDocument.UserData.Add(oSymbolHandle & oTable.Handle.Value.ToString, i)
                                Catch ex As Exception
                                    'Assume when not found at Usedata, already removed. No need to...
                                End Try

                                ' The first row that contains the handle always ends the row scan,
                                ' whether or not it changed.
                                Exit For
                            End If
                            Exit For
                        End If
                    End If
                Next

                ' The table XData is replaced by a buffer that begins with the ports-list app
                ' name, which is the name the selection filter above searches for.
                ' RegisterXDataApp is called first, before the XData is assigned.
                If IsItemChanged = True Then
                    RegisterXDataApp(acadApp, Trans, "VESTHyDrawPortsList")
                    Dim oXdata As ACDB.ResultBuffer
                    oXdata = New ACDB.ResultBuffer()
                    oXdata.Add(New ACDB.TypedValue(ACDB.DxfCode.ExtendedDataRegAppName, "VESTHyDrawPortsList"))
                    oXdata.Add(New ACDB.TypedValue(ACDB.DxfCode.ExtendedDataReal, False))
                    oTable.XData = oXdata
                End If
            Next
            ' Commits the edits to every table in one step.
            Trans.Commit()
        Catch ex As Exception
            ' Any exception rolls back changes to all tables.
            Trans.Abort()
        Finally
            Trans.Dispose()
            ' Releases the document lock after the transaction has been disposed.
            acDocLock.Dispose()
        End Try
    End Sub
End Class
