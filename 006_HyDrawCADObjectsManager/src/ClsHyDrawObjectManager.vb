Imports Autodesk.AutoCAD.Runtime

Partial Public Class HyDrawObjectsManager
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
#Region "Variables"

    Public Delegate Sub ActiveHyDrawSystemUpdatedEventHandler(sender As Object, eDocument As Autodesk.AutoCAD.ApplicationServices.Document)
    Public Delegate Sub BlockEditingCommandEndedEventHandler(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
    Public Delegate Sub CommandEndedEventHandler(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
    Public Delegate Sub CommandWillStartEventHandler(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)

#End Region
#Region "Methods"


#Region "Update PartList"


    ''' <summary>
    ''' Refreshes every parts-list table in the active drawing from the active system's accessories,
    ''' which are looked up by the names stored in each row's Handle custom data. Each table is
    ''' opened for read and upgraded to write, and its rows are compared column by column. All
    ''' tables share one transaction, so any exception aborts the changes to every table.
    ''' </summary>
    Private Shared Sub UpdatePartListTableForSystem(drgSettings As HyDrawCAD2022_Utility.Settings, SymbolProp As HyDrawCAD_InsertSymbol.SymbolProperty)

        ' The active document is used throughout for the editor selection, the document lock and
        ' the transaction on its database.
        Dim mDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Dim objs() As Autodesk.AutoCAD.DatabaseServices.ObjectId
        ' Group code 1001 is the xdata application name, so this one-item filter selects only
        ' entities that carry xdata registered under VESTHyDrawPartsList.
        Dim filList(0) As Autodesk.AutoCAD.DatabaseServices.TypedValue
        filList.SetValue(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, "VESTHyDrawPartsList"), 0)
        Dim myFilter As New Autodesk.AutoCAD.EditorInput.SelectionFilter(filList)
        Dim PromptSelResult As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = mDoc.Editor.SelectAll(myFilter)
        Dim SelSet As Autodesk.AutoCAD.EditorInput.SelectionSet = PromptSelResult.Value
        Dim QTY As Integer

        ' Any status other than OK, such as no matching entities, leaves the drawing untouched.
        If PromptSelResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            SelSet = PromptSelResult.Value
            If Not SelSet Is Nothing Then
                Dim trans As Autodesk.AutoCAD.DatabaseServices.Transaction = mDoc.Database.TransactionManager.StartTransaction()
                ' The lock is taken so the table entities can be opened for write.
                Dim lock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = mDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Try
                    objs = SelSet.GetObjectIds()
                    For Each oid As Autodesk.AutoCAD.DatabaseServices.ObjectId In objs
                        Dim objForXData As Autodesk.AutoCAD.DatabaseServices.Entity = CType(trans.GetObject(oid, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Entity)

                        ' Non-table entities that happen to carry the same xdata application are
                        ' skipped.
                        If (TypeOf objForXData Is Autodesk.AutoCAD.DatabaseServices.Table) Then
                            Dim TblPartList As Autodesk.AutoCAD.DatabaseServices.Table = objForXData
                            TblPartList.UpgradeOpen()
                            Dim SetDirty As Boolean = False
                            For rc As Integer = 0 To TblPartList.Rows.Count - 1
                                Dim SymbHndl As String = ""
                                Dim RowDirty As Boolean = False
                                ' Any failure reading the Handle entry leaves SymbHndl empty, so
                                ' the row is skipped.
                                Try
                                    SymbHndl = TblPartList.Rows(rc).GetCustomData("Handle")
                                Catch

                                End Try
                                If SymbHndl <> "" Then
                                    ' The Contains test ignores case, but the Replace calls below
                                    ' match only the exact strings "_SYS" and "KEY". For example,
                                    ' "KEYA1;KEYB2_SYS" becomes "A1;B2" and then splits into "A1"
                                    ' and "B2".
                                    If SymbHndl.ToUpper.Contains("SYS") Then
                                        SymbHndl = SymbHndl.Replace("_SYS", "")
                                        SymbHndl = SymbHndl.Replace("KEY", "")
                                        Dim Symbnames() As String = SymbHndl.Split(";").ToArray

                                        For Each SymbName As String In Symbnames
                                            ' Several accessories can feed one row; each later
                                            ' accessory overwrites the same cells.
                                            Dim HyD_Sym As HyDrawSystem.Accessory = ActiveHydrawSystem.Accessories.Item(SymbName)
                                            If Not (HyD_Sym Is Nothing) Then

                                                QTY = 1
                                                For QtyCol As Integer = 0 To TblPartList.Columns.Count - 1
                                                    Dim QtyColName As String = ""
                                                    Try
                                                        QtyColName = TblPartList.Columns(QtyCol).GetCustomData("ColumnName")
                                                    Catch ex As Exception

                                                    End Try
                                                    If (QtyColName.ToUpperInvariant = "QTY" Or QtyColName.ToUpperInvariant = "QUANTITY") AndAlso Not HyD_Sym.ModelData.PropertyExists(QtyColName) Then
                                                        QTY = CInt(TblPartList.Cells(rc, QtyCol).Value)
                                                    End If
                                                Next

                                                ' RowCnt indexes columns here, and rc is the row; a
                                                ' column is only filled when it carries a ColumnName
                                                ' entry.
                                                For RowCnt As Integer = 0 To TblPartList.Columns.Count - 1
                                                    Dim ColCellName As String = ""
                                                    Try
                                                        ColCellName = TblPartList.Columns(RowCnt).GetCustomData("ColumnName")
                                                    Catch ex As Exception

                                                    End Try
                                                    If ColCellName <> "" Then

                                                        Dim TmpProp As HyDrawSystem.PropertySpec
                                                        ' A named model property takes precedence over the
                                                        ' ITEMID column name. QTY and QUANTITY columns are
                                                        ' not compared; they only supply the multiplier for
                                                        ' float properties.
                                                        If HyD_Sym.ModelData.PropertyExists(ColCellName) Then
                                                            TmpProp = HyD_Sym.ModelData.Item(ColCellName)
                                                        ElseIf ColCellName.ToUpperInvariant.Equals("ITEMID") Then
                                                            TmpProp = HyD_Sym.ItemID
                                                        Else
                                                            If ColCellName.ToUpperInvariant = "QTY" Or ColCellName.ToUpperInvariant = "QUANTITY" Then
                                                                ' QTY was read for this row before the column loop,
                                                                ' so this gives the same value. CInt fails on
                                                                ' non-numeric cell text, which ends in the abort
                                                                ' below.
                                                                QTY = CInt(TblPartList.Cells(rc, RowCnt).Value)
                                                            End If

                                                            Continue For
                                                        End If
                                                        ' Writing an empty string here lets the
                                                        ' ToUpperInvariant comparisons below run on cells
                                                        ' that had no value.
                                                        If TblPartList.Cells(rc, RowCnt).Value Is Nothing Then
                                                            TblPartList.Cells(rc, RowCnt).Value = ""
                                                        End If
                                                        Dim SymPropValue As String = TmpProp.Value
                                                        If TmpProp.Datatype = HyDrawSystem.PropertySpec.EnumDataType.Float Then
                                                            ' For float properties the shown value is scaled by
                                                            ' quantity; for example, "2.5" with QTY 4 gives 10.
                                                            ' Blank values are left unscaled.
                                                            If Not (TmpProp.Value.Trim = "") Then
                                                                SymPropValue = CDbl(TmpProp.Value) * QTY
                                                            End If

                                                        End If
                                                        Dim SymPropValue_WithBrackets As String
                                                        ' Text from the last "{" onward is appended as a
                                                        ' unit. For example, value "12.5" with name
                                                        ' "Weight{kg}" gives "12.5 (kg)".
                                                        If TmpProp.Name.Contains("{") Then
                                                            SymPropValue_WithBrackets = SymPropValue & " " & TmpProp.Name.Remove(0, TmpProp.Name.LastIndexOf("{"))
                                                            SymPropValue_WithBrackets = SymPropValue_WithBrackets.Replace("{", "(")
                                                            SymPropValue_WithBrackets = SymPropValue_WithBrackets.Replace("}", ")")
                                                        Else
                                                            SymPropValue_WithBrackets = SymPropValue
                                                        End If

                                                        ' The cell is rewritten only when its text, ignoring
                                                        ' case, matches neither the plain value nor the
                                                        ' bracketed form, so unchanged rows stay untouched.
                                                        If TblPartList.Cells(rc, RowCnt).Value.ToUpperInvariant <> SymPropValue.ToUpperInvariant Then
                                                            If TblPartList.Cells(rc, RowCnt).Value.ToUpperInvariant <> SymPropValue_WithBrackets.ToUpperInvariant Then

                                                                ' The unscaled TmpProp.Value is passed together with
                                                                ' the property's internal name and datatype, even
                                                                ' when the compared value was multiplied by QTY.
                                                                SetCustomData(TblPartList, rc, RowCnt, TmpProp.InternalName.ToUpperInvariant, TmpProp.Value, CStr(TmpProp.Datatype))
                                                                SetDirty = True
                                                                RowDirty = True
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        Next

                                    End If

                                End If
                                ' RowDirty is set per row, so only rows that changed are marked
                                ' IsChanged.
                                If RowDirty = True Then
                                    TblPartList.Rows(rc).SetCustomData("IsChanged", CObj("True"))
                                End If
                            Next

                            If SetDirty = True Then
                                ' The application name is registered before the xdata is assigned,
                                ' since AutoCAD rejects xdata for an unregistered application.
                                RegisterXDataApp(mDoc, trans, "VESTHyDrawPartsList")
                                Dim rb As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
                                rb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, "VESTHyDrawPartsList"))
                                rb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1040, False))
                                ' The table's xdata under this application is replaced, which
                                ' keeps the table selectable by the filter used above.
                                TblPartList.XData = rb

                            End If

                        End If

                    Next

                    ' Commit runs only after every selected table has been processed.
                    trans.Commit()
                Catch ex As Exception
                    trans.Abort()
                Finally
                    ' The transaction is disposed before the lock is released, on both the success
                    ' path and the failure path.
                    trans.Dispose()
                    lock.Dispose()
                End Try

            End If
        End If


    End Sub


#End Region
#End Region


End Class

Public Class ClsHyDrawObjectManager
#Region "Commands"
    ''' <summary>
    ''' The ObjectManager command creates a new manager for each call and fills it through
    ''' PopulateObjectManager.
    ''' </summary>
    <CommandMethod("ObjectManager")> Public Shared Sub LoadPObjectManage()

        Dim oMgr As New HyDrawObjectsManager
        oMgr.PopulateObjectManager()
        oMgr = Nothing
    End Sub


#End Region
    Public Shared Sub Test()
        ' Test only forwards to the shared TestMethod.
        HyDrawObjectsManager.TestMethod()
    End Sub
End Class
