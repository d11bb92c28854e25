Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.InteropServices

Imports Autodesk.AutoCAD.Runtime
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Publishing
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Imports System.Math
Imports Autodesk.AutoCAD.Internal


Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_InsertSymbol
Imports HyDrawSystem
Imports HyDrawCAD_Connections

Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices.Core

Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication

    ''' <summary>
    ''' Finds every entity carrying xdata registered as "VESTHyDrawConnectorList" and walks each
    ''' table's rows. For rows that list a component in oSymbolCol, it compares each named column
    ''' with the component's current property and pushes any differing value back into the table.
    ''' The table is then re-tagged with fresh xdata. Every change to every matching table happens
    ''' in one transaction, so an exception anywhere aborts the whole run.
    ''' </summary>
    Private Shared Sub UpdateConnectorListTableForComps(ByVal oSymbolCol As ObjectIdCollection)
        Dim acDoc As Document = Acad.DocumentManager.MdiActiveDocument
        Dim acSSPrompt As PromptSelectionResult
        Dim acSSet As SelectionSet
        Dim oSelectedObjs As ObjectId()
        Dim oObjID As ObjectId
        Dim mAcadDBobj As Entity
        Dim mSymbolProperty As SymbolProperty
        Dim docLock As DocumentLock
        Dim HandStr As String

        Dim AssociateObject As Object

        Dim oPropSpecSymbol As PropertySpec

        Dim ComponentChangedID As ObjectId
        Dim ConnectorLineID As String
        Dim ComponentItemID As String
        Dim ComponentQTY As Integer
        Dim ItemQTY As Integer

        Dim ColString As String
        Dim RowHandles As String()
        Dim oRowHandle As String
        Dim UpdatedProp As Boolean
        Dim TableUpdated As Boolean

        Dim mtable As Table
        Dim I As Integer
        Dim J As Integer
        Dim tr As Transaction

        mSymbolProperty = New SymbolProperty(acDoc)

        Dim acSSFilter(0) As TypedValue
        acSSFilter.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawConnectorList"), 0)
        Dim filter As SelectionFilter = New SelectionFilter(acSSFilter)
        ' SelectAll with a regapp filter returns only entities whose xdata names this application,
        ' so untagged tables are never touched.
        acSSPrompt = acDoc.Editor.SelectAll(filter)

        acSSet = acSSPrompt.Value
        ' A non-OK status, such as an empty selection, ends the method without opening a
        ' transaction or taking a lock.
        If acSSPrompt.Status = PromptStatus.OK Then
            acSSet = acSSPrompt.Value
            If acSSet Is Nothing Then
                Exit Sub
            End If
            ' The transaction starts before the document lock, and both are released in the
            ' Finally block whether the run commits or aborts.
            tr = acDoc.Database.TransactionManager.StartTransaction()
            docLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Try
                oSelectedObjs = acSSet.GetObjectIds()
                For Each oObjID In oSelectedObjs
                    mAcadDBobj = tr.GetObject(oObjID, OpenMode.ForRead)
                    If TypeOf mAcadDBobj Is Table Then
                        mtable = mAcadDBobj
                        ' Upgraded once per table so cells and row data can be written later in
                        ' the loop.
                        mtable.UpgradeOpen()
                        ' UpdatedProp is reset per row; TableUpdated records whether any row of
                        ' the table was flagged IsChanged.
                        UpdatedProp = False
                        TableUpdated = False
                        For I = 0 To mtable.Rows.Count - 1
                            HandStr = ""
                            UpdatedProp = False
                            ' A row without "Handle" custom data throws, which is swallowed;
                            ' HandStr stays empty and the row is skipped.
                            Try
                                HandStr = mtable.Rows(I).GetCustomData("Handle")
                            Catch
                            End Try
                            If Not HandStr = "" Then
                                ' The stored string may hold several handles joined by ";" with a
                                ' "KEY" marker. Removing the marker and splitting yields one entry
                                ' per handle, and empty entries are ignored below.
                                HandStr = HandStr.ToUpper.Replace("KEY", "")
                                RowHandles = HandStr.Split(";").ToArray

                                For Each oRowHandle In RowHandles

                                    If Not oRowHandle = "" Then
                                        ' Each entry is converted to Long by VB string conversion
                                        ' and resolved without creating a new id. A non-numeric
                                        ' entry throws and aborts the whole transaction through
                                        ' the outer Catch.
                                        ComponentChangedID = ActiveDWGDocument.Database.GetObjectId(False, New Handle(CType(oRowHandle, Long)), 0)

                                        ' AssociateObject is late-bound, so ModelData, DesignData
                                        ' and Symbol are resolved at run time. It is fetched for
                                        ' every handle, including ones not in oSymbolCol.
                                        AssociateObject = GetCompObject(ComponentChangedID, mSymbolProperty)
                                        If oSymbolCol.Contains(ComponentChangedID) Then
                                            ' Columns are matched through their "ColumnName"
                                            ' custom data. Columns without it read as empty and
                                            ' are skipped.
                                            ComponentQTY = 1
                                            For qtyIDX As Integer = 0 To mtable.Columns.Count - 1
                                                Try
                                                    ColString = mtable.Columns(qtyIDX).GetCustomData("ColumnName")
                                                    If ColString.ToUpperInvariant = "QTY" Or ColString.ToUpperInvariant = "QUANTITY" Then
                                                        ComponentQTY = mtable.Cells(I, qtyIDX).Value
                                                        Exit For
                                                    End If
                                                Catch ex As System.Exception
                                                End Try
                                            Next
                                            For J = 0 To mtable.Columns.Count - 1
                                                ColString = ""
                                                Try
                                                    ColString = mtable.Columns(J).GetCustomData("ColumnName")
                                                Catch ex As System.Exception
                                                End Try


                                                If Not ColString = "" Then
                                                    ' Lookup order is model data first, then design
                                                    ' data, then the ITEMID symbol field. QTY/QUANTITY
                                                    ' columns only record the quantity, and any other
                                                    ' name is skipped with Continue For.
                                                    If AssociateObject.ModelData.PropertyExists(ColString) = True Then
                                                        oPropSpecSymbol = CType(AssociateObject.ModelData.Item(ColString), PropertySpec)
                                                    Else
                                                        'design property
                                                        If AssociateObject.DesignData.PropertyExists(ColString) = True Then
                                                            oPropSpecSymbol = CType(AssociateObject.DesignData.Item(ColString), PropertySpec)

                                                        Else

                                                            If ColString.ToUpperInvariant.Equals("ITEMID") Then
                                                                oPropSpecSymbol = CType(AssociateObject.Symbol.ItemID, PropertySpec)

                                                            Else
                                                                If ColString.ToUpperInvariant = "QTY" Or ColString.ToUpperInvariant = "QUANTITY" Then
                                                                    ' ComponentQTY is read for this row before the column
                                                                    ' loop, so the multiplication at the Datatype 3 branch
                                                                    ' uses this row's quantity.
                                                                    ComponentQTY = mtable.Cells(I, J).Value
                                                                End If
                                                                Continue For
                                                            End If
                                                        End If
                                                    End If

                                                    If Not oPropSpecSymbol Is Nothing Then
                                                        ' Entered for any property whose internal name is
                                                        ' ITEMID. Work happens only when the column is also
                                                        ' named ITEMID, and UpdatedProp is then set even if
                                                        ' no value differed.
                                                        If oPropSpecSymbol.InternalName.ToUpperInvariant = "ITEMID" Then
                                                            If ColString.ToUpperInvariant = "ITEMID" Then
                                                                ComponentItemID = mtable.Cells(I, J).Value
                                                                If oPropSpecSymbol.InternalName.ToUpperInvariant = "ITEMID" Then
                                                                    Dim ExpValueStr As String
                                                                    ' Scans the same row for a QTY/QUANTITY column and
                                                                    ' parses it with Integer.Parse. Columns that lack
                                                                    ' custom data or hold non-integers throw and are
                                                                    ' passed over. If none is found, ItemQTY stays 0.
                                                                    ItemQTY = 0
                                                                    For colIDX = 0 To mtable.Columns.Count - 1
                                                                        Dim Checkdata As Boolean = True
                                                                        Try
                                                                            ExpValueStr = mtable.Columns(colIDX).GetCustomData("ColumnName")
                                                                            If ExpValueStr.ToUpperInvariant = "QTY" Or ExpValueStr.ToUpperInvariant = "QUANTITY" Then
                                                                                ItemQTY = Integer.Parse(mtable.Cells(I, colIDX).Value)
                                                                                Exit For
                                                                            End If
                                                                        Catch ex As System.Exception
                                                                            Checkdata = False
                                                                        End Try
                                                                    Next

                                                                    ' With a quantity above 1 the row is written under
                                                                    ' the "LINEID" key; otherwise it is written under
                                                                    ' "ITEMID". Either way SetCustomData receives the
                                                                    ' property's current value and datatype.
                                                                    If ItemQTY > 1 Then
                                                                        ConnectorLineID = oPropSpecSymbol.Value.ToString
                                                                        ' Both sides are upper-cased, so the comparison
                                                                        ' ignores case.
                                                                        If Not ComponentItemID.ToUpperInvariant = ConnectorLineID.ToUpperInvariant Then
                                                                            SetCustomData(mtable, I, J, "LINEID", ConnectorLineID, oPropSpecSymbol.Datatype)
                                                                        End If
                                                                    Else
                                                                        If Not ComponentItemID.ToUpperInvariant = oPropSpecSymbol.Value.ToUpperInvariant Then
                                                                            SetCustomData(mtable, I, J, "ITEMID", oPropSpecSymbol.Value, oPropSpecSymbol.Datatype)
                                                                        End If
                                                                    End If
                                                                End If
                                                                UpdatedProp = True
                                                            End If
                                                        Else
                                                            ' Only a column whose name equals the property's
                                                            ' internal name, ignoring case, is compared.
                                                            If oPropSpecSymbol.InternalName.ToUpperInvariant = ColString.ToUpperInvariant Then
                                                                ' An empty cell is set to "" so the ToUpperInvariant
                                                                ' calls below always have a string.
                                                                If mtable.Cells(I, J).Value Is Nothing Then
                                                                    mtable.Cells(I, J).Value = ""
                                                                End If
                                                                Dim CompareVal As String = oPropSpecSymbol.Value
                                                                ' For Datatype 3 a non-blank value is multiplied by
                                                                ' the row quantity. For example, "2.5" with
                                                                ' ComponentQTY 4 gives CompareVal "10", converted
                                                                ' back to text.
                                                                If oPropSpecSymbol.Datatype = PropertySpec.EnumDataType.Integer Then
                                                                    If Not oPropSpecSymbol.Value.Trim = "" Then
                                                                        CompareVal = CType(oPropSpecSymbol.Value, Double) * ComponentQTY
                                                                    End If
                                                                End If
                                                                Dim IsCompared As Boolean
                                                                IsCompared = False
                                                                Dim CompareValExpr As String
                                                                ' A display name ending in a braced suffix adds it
                                                                ' in parentheses. For example, CompareVal "10" with
                                                                ' Name "Length {mm}" gives "10 (mm)", so a cell
                                                                ' reading "10 (MM)" counts as matching.
                                                                If oPropSpecSymbol.Name.Contains("{") Then
                                                                    CompareValExpr = CompareVal + " " + oPropSpecSymbol.Name.Remove(0, oPropSpecSymbol.Name.LastIndexOf("{"))
                                                                    CompareValExpr = CompareValExpr.Replace("{", "(")
                                                                    CompareValExpr = CompareValExpr.Replace("}", ")")
                                                                Else
                                                                    CompareValExpr = CompareVal
                                                                End If
                                                                ' A cell that matches neither the bare value nor the
                                                                ' suffixed form gets the raw, unmultiplied property
                                                                ' value through SetCustomData, and the next column
                                                                ' is processed.
                                                                If mtable.Cells(I, J).Value.ToUpperInvariant <> CompareVal.ToUpperInvariant Then
                                                                    If mtable.Cells(I, J).Value.ToUpperInvariant <> CompareValExpr.ToUpperInvariant Then

                                                                        SetCustomData(mtable, I, J, oPropSpecSymbol.InternalName.ToUpperInvariant, oPropSpecSymbol.Value, oPropSpecSymbol.Datatype)
                                                                        UpdatedProp = True
                                                                        Continue For
                                                                    Else
                                                                        IsCompared = True
                                                                    End If
                                                                Else
                                                                    IsCompared = True
                                                                End If
                                                                ' Even when the displayed text matches, the value
                                                                ' stored in the cell's custom data under the
                                                                ' internal name is checked. A mismatch there
                                                                ' refreshes that value and the "DATATYPE" entry.
                                                                If IsCompared = True Then
                                                                    Dim TableText As String = ""
                                                                    Try
                                                                        ' If the cell has no custom data under this key, the
                                                                        ' read throws and is swallowed, so the cell is left
                                                                        ' as it is.
                                                                        TableText = CType(mtable.Cells(I, J), CellRange).GetCustomData(oPropSpecSymbol.InternalName.ToUpperInvariant)
                                                                        If Not TableText.ToUpperInvariant = oPropSpecSymbol.Value.ToUpperInvariant Then
                                                                            CType(mtable.Cells(I, J), CellRange).SetCustomData(oPropSpecSymbol.InternalName.ToUpperInvariant, oPropSpecSymbol.Value)
                                                                            CType(mtable.Cells(I, J), CellRange).SetCustomData("DATATYPE", oPropSpecSymbol.Datatype)
                                                                            ' Content colour is reset to ACI 0 (ByBlock), and
                                                                            ' "CellColor" is set to 0 to match, clearing any
                                                                            ' earlier erased-row marking.
                                                                            CType(mtable.Cells(I, J), CellRange).ContentColor = Color.FromColorIndex(ColorMethod.ByAci, 0)
                                                                            CType(mtable.Cells(I, J), CellRange).SetCustomData("CellColor", 0)
                                                                            UpdatedProp = True
                                                                            Continue For

                                                                        End If
                                                                    Catch ex As System.Exception
                                                                    End Try
                                                                End If

                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next

                                            If UpdatedProp = True Then
                                                ' Flags the row under "IsChanged" whenever
                                                ' UpdatedProp is true at the end of the row, per the
                                                ' reset rule above.
                                                mtable.Rows(I).SetCustomData("IsChanged", "True")
                                                TableUpdated = True
                                            End If
                                        End If

                                    End If

                                Next
                            End If
                        Next
                        If TableUpdated = True Then
                            ' The regapp must be registered before xdata can name it. The table's
                            ' whole xdata is then replaced with the app name and a real-coded
                            ' False entry, which keeps it found by the selection filter.
                            RegisterXDataApp(acDoc, tr, "VESTHyDrawConnectorList")
                            Dim xdataResBuf As ResultBuffer = New ResultBuffer()
                            xdataResBuf.Add(New TypedValue(CType(DxfCode.ExtendedDataRegAppName, Integer), "VESTHyDrawConnectorList"))
                            xdataResBuf.Add(New TypedValue(CType(DxfCode.ExtendedDataReal, Integer), False))

                            CType(mtable, DBObject).XData = xdataResBuf

                        End If
                    End If
                Next
                ' One commit covers every table. Any exception from a row or cell not caught
                ' locally aborts all of them.
                tr.Commit()
            Catch ex As System.Exception
                tr.Abort()
            Finally
                tr.Dispose()
                docLock.Dispose()


            End Try
        End If

    End Sub
    ''' <summary>
    ''' Marks the first row in each tagged table whose "Handle" text, upper-cased and with "KEY"
    ''' removed, equals oSymbolHandle exactly. A row listing several ";"-joined handles matches only
    ''' if the whole string equals it, and oSymbolHandle itself is compared as given.
    ''' </summary>
    Public Shared Sub UpdateConnectorChange(ByVal oSymbolHandle As String)
        Dim acDoc As Document = Acad.DocumentManager.MdiActiveDocument
        Dim acSSPrompt As PromptSelectionResult
        Dim acSSet As SelectionSet
        Dim oSelectedObjs As ObjectId()
        Dim oObjID As ObjectId
        Dim mAcadDBobj As Entity
        Dim mSymbolProperty As SymbolProperty
        Dim docLock As DocumentLock
        Dim HandStr As String

        Dim UpdatedProp As Boolean

        Dim mtable As Table
        Dim I As Integer
        Dim J As Integer
        Dim tr As Transaction

        mSymbolProperty = New SymbolProperty(acDoc)
        ' Refreshes the shared settings field from the active document before the tables are
        ' processed.
        drgSettings = CUtility.ReadData(acDoc)

        Dim acSSFilter(0) As TypedValue
        acSSFilter.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawConnectorList"), 0)
        Dim filter As SelectionFilter = New SelectionFilter(acSSFilter)
        acSSPrompt = acDoc.Editor.SelectAll(filter)

        acSSet = acSSPrompt.Value
        If acSSPrompt.Status = PromptStatus.OK Then
            acSSet = acSSPrompt.Value
            ' A failed or empty selection exits before the transaction and lock are created.
            If acSSet Is Nothing Then
                Exit Sub
            End If
            tr = acDoc.Database.TransactionManager.StartTransaction()
            docLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Try
                oSelectedObjs = acSSet.GetObjectIds()
                For Each oObjID In oSelectedObjs
                    mAcadDBobj = tr.GetObject(oObjID, OpenMode.ForRead)
                    If TypeOf mAcadDBobj Is Table Then
                        mtable = mAcadDBobj
                        mtable.UpgradeOpen()
                        UpdatedProp = False
                        For I = 0 To mtable.Rows.Count - 1
                            Dim ReadDataOk As Boolean = True
                            ' Rows whose "Handle" custom data cannot be read are skipped rather
                            ' than aborting the table.
                            Try
                                HandStr = mtable.Rows(I).GetCustomData("Handle")
                            Catch ex As System.Exception
                                ReadDataOk = False
                            End Try
                            If ReadDataOk = True Then
                                HandStr = HandStr.ToUpper.Replace("KEY", "")
                                If HandStr = oSymbolHandle Then

                                    If Not mtable.IsWriteEnabled Then mtable.UpgradeOpen()
                                    ' A matching row is marked erased and its changed flag is
                                    ' cleared, whatever state earlier updates left.
                                    mtable.Rows(I).SetCustomData("IsErased", "True")
                                    mtable.Rows(I).SetCustomData("IsChanged", "False")

                                    For J = 0 To mtable.Columns.Count - 1
                                        ' Only cells holding a value are recoloured. Each cell's
                                        ' previous colour index is saved under "CellColor" first,
                                        ' so it can be recovered later.
                                        If Not mtable.Cells(I, J).Value Is Nothing Then

                                            Dim CellContent As CellContent
                                            ' Only the first content of each cell is read and
                                            ' recoloured.
                                            CellContent = mtable.Cells(I, J).Contents(0)
                                            Try
                                                If Not CellContent.ContentColor = If(mtable.Cells(0, 0).Contents(0).ContentColor = Color.FromColor(System.Drawing.Color.Red), Color.FromColor(System.Drawing.Color.White), Color.FromColor(System.Drawing.Color.Red)) Then CType(mtable.Cells(I, J), CellRange).SetCustomData("CellColor", CellContent.ContentColor.ColorIndex())
                                                ' The colour depends on the first content of cell
                                                ' (0,0). If that is red, rows are marked white;
                                                ' otherwise they are marked red. Errors for a single
                                                ' cell are swallowed so the rest of the row is still
                                                ' processed.
                                                If mtable.Cells(0, 0).Contents(0).ContentColor = Color.FromColor(System.Drawing.Color.Red) Then
                                                    CellContent.ContentColor = Color.FromColor(System.Drawing.Color.White)
                                                Else
                                                    CellContent.ContentColor = Color.FromColor(System.Drawing.Color.Red)
                                                End If
                                            Catch ex As System.Exception
                                            End Try

                                        End If
                                    Next
                                    ' Stops after the first match, so duplicate rows for the same
                                    ' handle in one table are left unmarked.
                                    Exit For
                                End If


                            End If

                        Next

                    End If
                Next
                ' Changes to all tables are committed together. An exception aborts them all, and
                ' the lock and transaction are always disposed.
                tr.Commit()
            Catch ex As System.Exception
                tr.Abort()
            Finally
                tr.Dispose()
                docLock.Dispose()


            End Try
        End If
    End Sub
    ''' <summary>
    ''' Checks rows against the drawing and marks those whose component has been erased. With the
    ''' default empty DeletedHandle, String.Contains("") is true for every string, so every row with
    ''' readable "Handle" data is checked. No document lock is taken here, unlike the other two
    ''' methods.
    ''' </summary>
    Public Shared Sub UpdateConnectorListTableForErased(Optional ByVal DeletedHandle As String = "")
        Dim acDoc As Document = Acad.DocumentManager.MdiActiveDocument
        Dim acSSPrompt As PromptSelectionResult
        Dim acSSet As SelectionSet
        Dim oSelectedObjs As ObjectId()
        Dim oObjID As ObjectId
        Dim mAcadDBobj As Entity
        Dim tr As Transaction

        Dim acSSFilter(0) As TypedValue
        acSSFilter.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawConnectorList"), 0)
        Dim filter As SelectionFilter = New SelectionFilter(acSSFilter)
        ' Uses the same regapp filter as the other methods, so only tagged tables are scanned.
        acSSPrompt = acDoc.Editor.SelectAll(filter)

        acSSet = acSSPrompt.Value
        If acSSPrompt.Status = PromptStatus.OK Then
            acSSet = acSSPrompt.Value
            If acSSet Is Nothing Then
                Exit Sub
            End If
            tr = acDoc.Database.TransactionManager.StartTransaction()

            Try
                oSelectedObjs = acSSet.GetObjectIds()
                For Each oObjID In oSelectedObjs
                    ' Tables are opened for read and upgraded only when a row actually needs
                    ' marking.
                    mAcadDBobj = tr.GetObject(oObjID, OpenMode.ForRead)
                    If TypeOf mAcadDBobj Is Table Then
                        Dim mtable As Table
                        Dim HandStr As String
                        mtable = mAcadDBobj
                        For I = 0 To mtable.Rows.Count - 1
                            Dim ReadDataOk As Boolean = True
                            Try
                                ' When a handle is given, rows whose stored text does not contain
                                ' it are skipped. A row without "Handle" data throws and is
                                ' skipped through ReadDataOk.
                                HandStr = mtable.Rows(I).GetCustomData("Handle")
                                If HandStr.Contains(DeletedHandle.ToString) = False Then
                                    Continue For
                                End If
                            Catch ex As System.Exception
                                ReadDataOk = False
                            End Try
                            If ReadDataOk = True Then
                                Dim oRowObjID As ObjectId
                                Dim countErased As Integer
                                countErased = 0

                                Try
                                    ' The "KEY" markers are removed, the text is split on ";",
                                    ' and each non-empty handle is converted to Long.
                                    For Each oRowHandle As String In HandStr.ToUpper.Replace("KEY", "").Split(";"c)
                                        If Not oRowHandle = "" Then
                                            oRowObjID = acDoc.Database.GetObjectId(False, New Handle(CType(oRowHandle, Long)), 0)
                                            ' GetObjectId without create returns the existing id, and
                                            ' IsErased is true only if that component has been erased. An
                                            ' unresolved handle throws into the empty Catch and stops
                                            ' the check of the remaining handles.
                                            If oRowObjID.IsErased = True Then
                                                countErased += 1
                                            End If
                                        End If
                                    Next
                                Catch ex As System.Exception

                                End Try
                                If countErased > 0 Then

                                    If Not mtable.IsWriteEnabled Then mtable.UpgradeOpen()
                                    ' Only "IsErased" is set here; the row's "IsChanged" flag is
                                    ' left as it was.
                                    mtable.Rows(I).SetCustomData("IsErased", "True")

                                    For J = 0 To mtable.Columns.Count - 1
                                        If Not mtable.Cells(I, J).Value Is Nothing Then
                                            Dim CellContent As CellContent
                                            CellContent = mtable.Cells(I, J).Contents(0)
                                            Try
                                                ' The old colour index is saved to "CellColor"
                                                ' before recolouring. The red/white choice follows
                                                ' cell (0,0) in the same way as
                                                ' UpdateConnectorChange.
                                                If Not CellContent.ContentColor = If(mtable.Cells(0, 0).Contents(0).ContentColor = Color.FromColor(System.Drawing.Color.Red), Color.FromColor(System.Drawing.Color.White), Color.FromColor(System.Drawing.Color.Red)) Then CType(mtable.Cells(I, J), CellRange).SetCustomData("CellColor", CellContent.ContentColor.ColorIndex())

                                                If mtable.Cells(0, 0).Contents(0).ContentColor = Color.FromColor(System.Drawing.Color.Red) Then
                                                    CellContent.ContentColor = Color.FromColor(System.Drawing.Color.White)
                                                Else
                                                    CellContent.ContentColor = Color.FromColor(System.Drawing.Color.Red)
                                                End If
                                            Catch ex As System.Exception

                                            End Try
                                        End If
                                    Next
                                End If
                            End If

                        Next
                    End If
                Next
                ' A single commit covers all tables. The bare Catch aborts everything on any
                ' unhandled exception.
                tr.Commit()
            Catch
                tr.Abort()
            Finally
                tr.Dispose()
            End Try
        End If
    End Sub


End Class
