Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    'Hydraw licence related

    ''' <summary>
    ''' Opens the entity read-only and branches three ways: a valid symbol goes to the symbol grid
    ''' or the system grid, a connection line goes to the symbol grid, and anything else clears it.
    ''' Unlike PopulateSymbolProperty, it looks up the system if none is held and rebuilds a
    ''' connection line's item before showing it. Any exception aborts the transaction and is
    ''' swallowed, so the grids can be left partly updated.
    ''' </summary>
    Public Sub RefreshPropertyManager(ByVal objectID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal ShowSymbolProperties As Boolean)
        LastPopultedTime = Now.TimeOfDay
        lblHelp.Text = ""

        Dim TR As Autodesk.AutoCAD.DatabaseServices.Transaction
        ' All entity and property reads below run inside this transaction; it is committed only if
        ' no exception occurs.
        TR = oTransactionManager.StartTransaction
        Try
            ' The system is found from the document's window handle. PopulateSymbolProperty does
            ' not do this lookup, so it relies on this field already being set.
            If oHydrwSystem Is Nothing Then
                oHydrwSystem = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.HyDSystemCol(oDocument.Window.Handle)
            End If

            ' The cast to Entity throws for a non-entity object, which ends in the Catch and Abort
            ' below.
            Dim oEntity As Autodesk.AutoCAD.DatabaseServices.Entity = TR.GetObject(objectID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            If oSymbolProperty.IsValidSymbol(oEntity) Then
                HyDrawPropertyGrid.AcessoryGridVisible = True
                ' If the symbol's block definition is erased, the symbol grid is simply cleared.
                If oEntity.BlockId.IsErased = False Then
                    ' Tab 0 with the flag set shows the symbol itself; any other tab or a False
                    ' flag shows the whole system with this symbol highlighted.
                    If TabControl1.SelectedIndex = 0 And ShowSymbolProperties = True Then
                        ' Items are keyed by the handle value as a decimal string: a handle of hex
                        ' 2A looks up "42".
                        Dim oHyDrawItem = oHydrwSystem.GetItembyID(CStr(oEntity.Handle.Value))
                        ' Envelopes hide the fetch button on both grids. Other symbols show it
                        ' again only on the symbol grid, and the system grid's button keeps its
                        ' last state.
                        If oSymbolProperty.IsEnvelope(oEntity) Then
                            HyDrawPropertyGrid.ModelFetchButtonVisible = False
                            HyDrawPropertyGridSystem.ModelFetchButtonVisible = False
                        Else
                            HyDrawPropertyGrid.ModelFetchButtonVisible = True
                        End If
                        HyDrawPropertyGrid.SelectedObject = oHyDrawItem
                        HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
                    Else
                        HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
                        ' The empty Catch means that, if the item, its symbol or its ItemID cannot
                        ' be reached, highlighting is skipped without any message.
                        Try
                            Dim xSymbolItemId As String = oHydrwSystem.GetItembyID(CStr(oEntity.Handle.Value)).Symbol.ItemID.value
                            HyDrawPropertyGridSystem.HighLightItem(xSymbolItemId)
                        Catch ex As Exception
                        End Try
                        ' Clears the symbol grid so it does not keep showing an earlier selection
                        ' while the system view is active.
                        If (Not HyDrawPropertyGrid.SelectedObject Is Nothing) Then
                            HyDrawPropertyGrid.SelectedObject = Nothing
                        End If
                    End If
                Else
                    HyDrawPropertyGrid.SelectedObject = Nothing
                End If
            ElseIf oConnectionProperty.IsValidConnectionLine(oEntity) Then
                ' The cached item is dropped before ReadSymbolProperties runs, and the lookup
                ' after it fetches the item again by the same handle key.
                oHydrwSystem.RemoveItembyID(CStr(oEntity.Handle.Value))
                ReadSymbolProperties(oEntity)

                Dim oHyDrawItem = oHydrwSystem.GetItembyID(CStr(oEntity.Handle.Value))
                HyDrawPropertyGrid.AcessoryGridVisible = False
                HyDrawPropertyGrid.ModelFetchButtonVisible = True

                ' Both values come from the "InternalProperties" group of the line.
                Dim xVersion As String = oConnectionProperty.GetPropValue(TR, oEntity, "Version", "InternalProperties")
                Dim xType As String = oConnectionProperty.GetPropValue(TR, oEntity, "Application", "InternalProperties")
                ' The comparison ignores case. An Electrical line always hides the fetch button.
                ' Another line hides it only when Version is not empty and its physical connection
                ' matches "DrillHole". With an empty Version the button stays visible.
                If xType.ToUpperInvariant() <> resManager.GetString("Electrical").ToUpperInvariant() Then
                    If xVersion <> "" Then
                        If oHyDrawItem.Symbol.PhysicalConnection.Value.ToString.ToUpperInvariant = resManager.GetString("DrillHole").ToUpperInvariant() Then
                            HyDrawPropertyGrid.ModelFetchButtonVisible = False
                        End If
                    End If
                Else
                    HyDrawPropertyGrid.ModelFetchButtonVisible = False
                End If

                HyDrawPropertyGrid.SelectedObject = oHyDrawItem
                SystemPropGridPopulated = True
            Else
                ' An entity that is not a valid symbol or a connection line but counts as an
                ' envelope leaves the symbol grid untouched; anything else clears it.
                If oSymbolProperty.IsEnvelope(oEntity) = True Then

                Else
                    HyDrawPropertyGrid.SelectedObject = Nothing
                End If
            End If
            TR.Commit()
        Catch ex As Exception
            TR.Abort()
        Finally
            ' Runs on both the commit path and the abort path, so the transaction is always
            ' disposed.
            TR.dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Same branching as RefreshPropertyManager, but with no system lookup and no rebuild of the
    ''' item: a connection line's existing item only gets its ConnectionNet re-read from the entity.
    ''' In the system view, envelopes also hide the system grid's fetch button. oHydrwSystem is used
    ''' without a Nothing check, so if it is unset the resulting exception aborts the transaction.
    ''' </summary>
    Friend Sub PopulateSymbolProperty(ByVal objectID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal ShowSymbolProperties As Boolean)
        LastPopultedTime = Now.TimeOfDay
        lblHelp.Text = ""
        Dim TR As Autodesk.AutoCAD.DatabaseServices.Transaction
        TR = oTransactionManager.StartTransaction
        Try

            Dim oEntity As Autodesk.AutoCAD.DatabaseServices.Entity = TR.GetObject(objectID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            If oSymbolProperty.IsValidSymbol(oEntity) Then
                HyDrawPropertyGrid.AcessoryGridVisible = True
                If oEntity.BlockId.IsErased = False Then
                    If TabControl1.SelectedIndex = 0 And ShowSymbolProperties = True Then
                        Dim oHyDrawItem = oHydrwSystem.GetItembyID(CStr(oEntity.Handle.Value))

                        If oSymbolProperty.IsEnvelope(oEntity) Then
                            HyDrawPropertyGrid.ModelFetchButtonVisible = False
                            HyDrawPropertyGridSystem.ModelFetchButtonVisible = False
                        Else
                            HyDrawPropertyGrid.ModelFetchButtonVisible = True
                        End If
                        HyDrawPropertyGrid.SelectedObject = oHyDrawItem
                    Else
                        ' Only envelopes change the system grid's button here; other symbols leave
                        ' it as it was.
                        If oSymbolProperty.IsEnvelope(oEntity) Then
                            HyDrawPropertyGridSystem.ModelFetchButtonVisible = False
                        End If
                        HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
                        'Hightlight Items
                        Try
                            Dim xSymbolItemId As String = oHydrwSystem.GetItembyID(CStr(oEntity.Handle.Value)).Symbol.ItemID.value
                            HyDrawPropertyGridSystem.HighLightItem(xSymbolItemId)
                        Catch ex As Exception
                        End Try
                        If (Not HyDrawPropertyGrid.SelectedObject Is Nothing) Then
                            HyDrawPropertyGrid.SelectedObject = Nothing
                        End If
                    End If
                Else
                    HyDrawPropertyGrid.SelectedObject = Nothing
                End If
            ElseIf oConnectionProperty.IsValidConnectionLine(oEntity) Then
                Dim oHyDrawItem = oHydrwSystem.GetItembyID(CStr(oEntity.Handle.Value))
                HyDrawPropertyGrid.AcessoryGridVisible = False
                HyDrawPropertyGrid.ModelFetchButtonVisible = True


                Dim xVersion As String = oConnectionProperty.GetPropValue(tr, oEntity, "Version", "InternalProperties")
                ' The net information is refreshed on every call, so the grid shows the line's
                ' current connection data.
                oHyDrawItem.Symbol.ConnectionNet = oConnectionProperty.ReadNetInfoData(oEntity)

                Dim xType As String = oConnectionProperty.GetPropValue(tr, oEntity, "Application", "InternalProperties")
                If xType.ToUpperInvariant() <> resManager.GetString("Electrical").ToUpperInvariant() Then
                    If xVersion <> "" Then
                        If oHyDrawItem.Symbol.PhysicalConnection.Value.ToString.ToUpperInvariant = resManager.GetString("DrillHole").ToUpperInvariant() Then
                            HyDrawPropertyGrid.ModelFetchButtonVisible = False
                        End If
                    End If
                Else
                    HyDrawPropertyGrid.ModelFetchButtonVisible = False
                End If

                HyDrawPropertyGrid.SelectedObject = oHyDrawItem
                SystemPropGridPopulated = True
            Else
                If oSymbolProperty.IsEnvelope(oEntity) = True Then

                Else
                    HyDrawPropertyGrid.SelectedObject = Nothing
                End If
            End If
            TR.Commit()
        Catch ex As Exception
            TR.Abort()
        Finally
            TR.dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Drops the references to the system and the helpers, then waits for finalizers and forces a
    ''' collection; any error during this is ignored.
    ''' </summary>
    Private Sub PropertyManager_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            oHydrwSystem = Nothing
            oSymbolProperty = Nothing
            oConnectionProperty = Nothing
            System.GC.WaitForPendingFinalizers()
            System.GC.Collect()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub PropertyManager_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both grids get a splitter distance of 150, scaled by the utility for the DPI of the
        ' parent form.
        HyDrawPropertyGrid.SetSpliterDistance(HyDrawCAD2022_Utility.CUtility.ChangeDimValueAccordingToDPI(150, ParentForm))
        HyDrawPropertyGridSystem.SetSpliterDistance(HyDrawCAD2022_Utility.CUtility.ChangeDimValueAccordingToDPI(150, ParentForm))
        SetToolTips()

        'Function to get eval message
        Try
            ' Reset first so that a failing licence check leaves the panel marked as not an
            ' evaluation copy.
            IsEvalVersion = False
            Dim oHyDCADLicenseCheck As New HyDrawCAD2022_LicenseCheck.CLicenseCheck()

            If oHyDCADLicenseCheck.LicenseSerialNumber IsNot String.Empty Then
                HyDrawLicenceSerialNo = oHyDCADLicenseCheck.LicenseSerialNumber.Trim
            End If
            If oHyDCADLicenseCheck.IsTrialLicense = True Then
                IsEvalVersion = True
            End If
            oHyDCADLicenseCheck = Nothing
        Catch ex As Exception
            ' On any licence-check error the serial number is cleared, and IsEvalVersion keeps the
            ' value it had reached.
            HyDrawLicenceSerialNo = String.Empty
        End Try

        Dim myutil As New HyDrawCAD2022_Utility.CUtility
        HyDrawVersionNo = myutil.ProductVersion
        myutil = Nothing
    End Sub

    ''' <summary>
    ''' After the user confirms, removes the first entry in the selected item's LinkedGeometries
    ''' whose FileName matches the clicked item. It then saves the linked data back to the symbol
    ''' entity and reassigns the grid's object so the list redraws. Nothing is removed unless the
    ''' clicked item is a HyDrawSystem.LinkedDocument.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_CADFilesDeleteButtonClick(sender As Object, e As System.EventArgs, SelectedItem As Object) Handles HyDrawPropertyGrid.CADFilesDeleteButtonClick
        Dim IsLinkedDocFound As Boolean = False
        If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheFile"), MsgBoxStyle.YesNo, Caption) = MsgBoxResult.Yes Then
            ' The panel runs outside a command, so the document is locked before SavelinkedData
            ' writes to the drawing; the Using block releases the lock even if saving throws.
            Using AcDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "DeleteCAD", "DeleteCAD", False)
                Dim oSelItem As Object
                ' The selection is held as Object, so the LinkedData and Symbol members below are
                ' resolved at run time.
                oSelItem = HyDrawPropertyGrid.SelectedObject
                If TypeOf (SelectedItem) Is HyDrawSystem.LinkedDocument Then
                    If oSelItem.LinkedData.LinkedGeometries IsNot Nothing Then
                        If oSelItem.LinkedData.LinkedGeometries.count > 0 Then
                            Dim XLinkedDocLastIndex As Integer = oSelItem.LinkedData.LinkedGeometries.count - 1
                            ' Exit For stops after the first match, so removing inside the loop
                            ' never shifts an index still to be visited. With names a, b, b,
                            ' clicking b removes only index 1.
                            For k As Integer = 0 To XLinkedDocLastIndex
                                If oSelItem.LinkedData.LinkedGeometries(k).FileName = SelectedItem.FileName Then
                                    oSelItem.LinkedData.LinkedGeometries.RemoveAt(k)
                                    IsLinkedDocFound = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                If IsLinkedDocFound Then
                    ' ShapeID holds the handle string used to find the symbol entity that receives
                    ' the updated linked data.
                    Dim SymbolHandle As String = oSelItem.Symbol.ShapeID
                    Dim oSymbol As Autodesk.AutoCAD.DatabaseServices.Entity
                    oSymbol = GetEntityFromHandle(SymbolHandle)
                    'Save additem region
                    oSymbolProperty.SavelinkedData(oSymbol, oSelItem.LinkedData)
                    HyDrawPropertyGrid.SelectedObject = oSelItem
                End If

            End Using
        End If
    End Sub

    ''' <summary>
    ''' Works like the CAD-file handler, but on LinkedDocuments, and it also tells the objects
    ''' manager to update the active system from the symbol's ObjectId after saving.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_DocumentDeleteButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByVal SelectedItem As Object) Handles HyDrawPropertyGrid.DocumentDeleteButtonClick
        Dim IsLinkedDocFound As Boolean = False
        If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheFile"), MsgBoxStyle.YesNo, Caption) = MsgBoxResult.Yes Then
            Using AcDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "DeleteDocument", "DeleteDocument", False)
                Dim oSelItem As Object
                oSelItem = HyDrawPropertyGrid.SelectedObject
                If TypeOf (SelectedItem) Is HyDrawSystem.LinkedDocument Then
                    If oSelItem.LinkedData.LinkedDocuments IsNot Nothing Then
                        If oSelItem.LinkedData.LinkedDocuments.count > 0 Then
                            Dim XLinkedDocLastIndex As Integer = oSelItem.LinkedData.LinkedDocuments.count - 1
                            For k As Integer = 0 To XLinkedDocLastIndex
                                If oSelItem.LinkedData.LinkedDocuments(k).FileName = SelectedItem.FileName Then
                                    oSelItem.LinkedData.LinkedDocuments.RemoveAt(k)
                                    IsLinkedDocFound = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                If IsLinkedDocFound Then
                    Dim SymbolHandle As String = oSelItem.Symbol.ShapeID
                    Dim oSymbol As Autodesk.AutoCAD.DatabaseServices.Entity
                    oSymbol = GetEntityFromHandle(SymbolHandle)
                    'Save additem region
                    oSymbolProperty.SavelinkedData(oSymbol, oSelItem.LinkedData)
                    HyDrawPropertyGrid.SelectedObject = oSelItem
                    ' Runs only after a match was removed and saved, and uses the entity returned
                    ' by GetEntityFromHandle.
                    HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oSymbol.ObjectId)
                End If

            End Using
        End If
    End Sub

End Class
