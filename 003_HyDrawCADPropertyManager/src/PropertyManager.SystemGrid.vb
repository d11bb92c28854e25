Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Windows.Forms
Imports HyDrawCAD2022_Utility
Imports RenneRo
Imports HyDrawSystem
Imports System.ComponentModel
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_InsertSymbol
Imports HyDrawControls
Imports HyDraw_UnitConverter
Imports System.Linq
Imports HyDrawCAD_DataInterface
Imports Autodesk.AutoCAD.EditorInput

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The clicked grid item's value is read late-bound through Symbol.ShapeID. An item without
    ''' that member throws, and the empty Catch then makes the click do nothing.
    ''' </summary>
    Private Sub HyDrawPropertyGridSystem_PropGridMouseClick(sender As Object, e As GridItem) Handles HyDrawPropertyGridSystem.PropGridMouseClick
        If SystemPropGridPopulated Then
            Try
                Dim oObjId As ObjectId()
                ' The implied selection is cleared first, so if no entity matches the ShapeID,
                ' nothing stays selected from before.
                oObjId = Nothing
                oDocument.Editor.SetImpliedSelection(oObjId)
                Dim shapeid As String = e.Value.Symbol.ShapeID
                Dim out As Entity = GetEntityFromHandle(shapeid)

                If Not out Is Nothing Then
                    oObjId = New ObjectId() {out.ObjectId}
                    ZoomObjects(out.ObjectId)
                    oDocument.Editor.SetImpliedSelection(oObjId)
                    ' The symbol grid is emptied, so it no longer shows properties that may belong
                    ' to another entity.
                    HyDrawPropertyGrid.SelectedObject = Nothing
                    oDocument.Editor.UpdateScreen()
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens every model space entity in its own transaction and unhighlights it. The document lock
    ''' lets this run from the panel outside a command.
    ''' </summary>
    Private Sub UnhighlightAllComponents()
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using doclock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = doc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using mytransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = doc.Database.TransactionManager.StartTransaction()
                Try
                    Dim objblk As DatabaseServices.BlockTable = mytransaction.GetObject(doc.Database.BlockTableId, DatabaseServices.OpenMode.ForRead)
                    Dim msbtr As DatabaseServices.BlockTableRecord = mytransaction.GetObject(objblk(DatabaseServices.BlockTableRecord.ModelSpace), DatabaseServices.OpenMode.ForRead)

                    For Each ObjId As DatabaseServices.ObjectId In msbtr
                        ' Each entity is opened for write, even on a locked layer, so it can be
                        ' unhighlighted.
                        Dim entity As DatabaseServices.Entity = mytransaction.GetObject(ObjId, DatabaseServices.OpenMode.ForWrite, False, True)
                        entity.Unhighlight()
                    Next
                    mytransaction.Commit()
                Catch ex As Exception
                    mytransaction.Abort()
                End Try
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Zooms the current view to one entity's extents. The view is measured in display coordinates,
    ''' so the world-space extents are converted before the width, height and centre are set.
    ''' </summary>
    Private Sub ZoomObjects(ByVal objid As Autodesk.AutoCAD.DatabaseServices.ObjectId)
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = doc.Database.TransactionManager.StartTransaction
            Try
                Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity
                Dim ed As Autodesk.AutoCAD.EditorInput.Editor = doc.Editor
                ent = tr.GetObject(objid, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                Using view As Autodesk.AutoCAD.DatabaseServices.ViewTableRecord = ed.GetCurrentView
                    Dim ucsMat As Autodesk.AutoCAD.Geometry.Matrix3d
                    ' This builds the display-to-world matrix from the view direction, target and
                    ' twist, in that order, and then inverts it. The result maps world points into
                    ' the view's own 2D coordinate space.
                    ucsMat = Autodesk.AutoCAD.Geometry.Matrix3d.PlaneToWorld(view.ViewDirection)
                    ucsMat = Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(view.Target - Autodesk.AutoCAD.Geometry.Point3d.Origin) * ucsMat
                    ucsMat = Autodesk.AutoCAD.Geometry.Matrix3d.Rotation(-view.ViewTwist, view.ViewDirection, view.Target) * ucsMat
                    ucsMat = ucsMat.Inverse

                    Dim ext As Autodesk.AutoCAD.DatabaseServices.Extents3d = ent.GeometricExtents

                    ' After this transform, X and Y are measured in the view plane, which is what
                    ' ViewTableRecord.Width, Height and CenterPoint expect.
                    ext.TransformBy(ucsMat)

                    ' A fixed margin of 5 drawing units is added to each side length. For example,
                    ' extents from (10,20) to (30,26) give a width of 25, a height of 11 and a
                    ' centre of (20,23).
                    view.Width = (ext.MaxPoint.X - ext.MinPoint.X) + 5
                    view.Height = (ext.MaxPoint.Y - ext.MinPoint.Y) + 5
                    view.CenterPoint = New Autodesk.AutoCAD.Geometry.Point2d((ext.MaxPoint.X + ext.MinPoint.X) / 2, (ext.MaxPoint.Y + ext.MinPoint.Y) / 2)

                    ' Any exception, such as an entity without valid extents, skips to the Abort,
                    ' and the view stays unchanged.
                    ed.SetCurrentView(view)
                End Using
                tr.Commit()

            Catch ex As Exception
                tr.Abort()

            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Acts only after a Yes confirmation and only for an Accessory. The item is removed from the
    ''' system, the whole remaining collection is saved, the grid is rebound and then the parts list
    ''' is updated using the accessory's NameID.
    ''' </summary>
    Private Sub HyDrawPropertyGridSystem_SystemAccessoryDeleteButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object) Handles HyDrawPropertyGridSystem.SystemAccessoryDeleteButtonClick
        If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheAccessory"), MsgBoxStyle.YesNo, Caption) = MsgBoxResult.Yes Then
            If TypeOf SelectedItem Is Accessory Then
                oHydrwSystem.Accessories.RemoveItem(SelectedItem)
                oSymbolProperty.SaveSystemAccessory(oHydrwSystem.Accessories)
                ' Reassigning SelectedObject makes the grid redraw from the now-shorter
                ' collection.
                HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem

                Dim cn As Accessory = TryCast(SelectedItem, Accessory)
                HyDrawObjectsManager.UpdatePartListTableForErased(Nothing, cn.NameID)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The selected object is used late-bound and must expose an Accessories collection. The dialog
    ''' receives that live collection and reports the chosen accessories in collOut.
    ''' </summary>
    Private Sub HyDrawPropertyGridSystem_SystemAccessoryFetchButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles HyDrawPropertyGridSystem.SystemAccessoryFetchButtonClick
        Dim obj As Object = HyDrawPropertyGridSystem.SelectedObject
        If Not obj Is Nothing Then
            Dim DrgSetting As HyDrawCAD2022_Utility.Settings = CUtility.ReadData()

            FAccessory.SetResourceManager(resManager)
            Dim AccDlg As FAccessory = New FAccessory
            Dim collOut As Accessories = New Accessories()
            If AccDlg.SelectComponent(obj.Accessories, String.Empty, DrgSetting.Application, DrgSetting.DrawingUnit, collOut) Then
                Dim cn As Accessory
                For Each cn In collOut
                    ' Each chosen accessory gets an item ID assigned against the system's existing
                    ' collection before the whole collection is saved.
                    HyDrawObjectsManager.AssignItemIDToSystemAccessory(cn, obj.Accessories)
                Next
                oSymbolProperty.SaveSystemAccessory(obj.Accessories)
                HyDrawPropertyGridSystem.SelectedObject = obj
            End If

            ' The dialog is disposed whether or not the user confirmed.
            AccDlg.Dispose()
            AccDlg = Nothing

            DrgSetting = Nothing
            collOut = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Like the fetch handler, but uses the new-accessory dialog. After a confirmed selection,
    ''' AssignSystemAccessoryID runs over the whole collection before it is saved.
    ''' </summary>
    Private Sub HyDrawPropertyGridSystem_SystemAccessoryNewFetchButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles HyDrawPropertyGridSystem.SystemAccessoryNewFetchButtonClick
        Dim obj As Object = HyDrawPropertyGridSystem.SelectedObject
        If Not obj Is Nothing Then
            Dim DrgSetting As HyDrawCAD2022_Utility.Settings = CUtility.ReadData()
            SelectNewAccessory.SetResourceManager(resManager)
            Dim SelAccDlg As SelectNewAccessory = New SelectNewAccessory
            If SelAccDlg.SelectAccessory(obj.Accessories, DrgSetting.Application) Then
                Dim oAcc As Accessory = SelAccDlg.GetAddedAccessory
                AssignSystemAccessoryID(obj.Accessories)
                oSymbolProperty.SaveSystemAccessory(obj.Accessories)
                HyDrawPropertyGridSystem.SelectedObject = obj

            End If
            SelAccDlg.Dispose()
            DrgSetting = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes to the shared library only when all three checks pass: data-write permission, an
    ''' Accessory item and an OK confirmation. Any failed check returns silently.
    ''' </summary>
    Private Sub HyDrawPropertyGridSystem_SystemAccessorySaveButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object) Handles HyDrawPropertyGridSystem.SystemAccessorySaveButtonClick
        Dim cu As CUtility = New CUtility
        If cu.CheckDataWritePermission() Then
            If TypeOf SelectedItem Is Accessory Then
                If MsgBox(resManager.GetString("DataWillBeSavedToTheHyDrawLibraryClickOKToContinue"), MsgBoxStyle.OkCancel, Caption) = MsgBoxResult.Ok Then
                    'Save New Accessory in HyDraw Standard Database
                    Dim accData As ComponentData = New ComponentData
                    ' The accessory's Application is read late-bound from the item. The drawing
                    ' unit comes from the DrgSetting field, not from a fresh read.
                    accData.SaveAccessory(TryCast(SelectedItem, Accessory), SelectedItem.Application, DrgSetting.DrawingUnit)
                    accData.Dispose()
                    accData = Nothing
                End If
            End If
        End If
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Tab 0 rebuilds the symbol selection list. Any other tab rebinds the system grid to
        ' whatever oHydrwSystem currently holds.
        If TabControl1.SelectedIndex = 0 Then
            PopulateSelectionList(True)
        Else
            HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem

        End If
    End Sub

    ''' <summary>
    ''' Links a CAD file to the selected symbol under a named document lock. The entity is found
    ''' from the symbol's ShapeID, and the linked data is saved even when the dialog is cancelled.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_CADFilesFetchButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles HyDrawPropertyGrid.CADFilesFetchButtonClick
        Dim obj As Object = HyDrawPropertyGrid.SelectedObject
        If Not obj Is Nothing Then
            Using DocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "FetchLinkedData", "FetchLinkedData", False)
                Dim shapeid As String = obj.Symbol.ShapeID
                Dim ent As Entity = GetEntityFromHandle(shapeid)
                fLinkCADFile.SetResourceManager(resManager)
                Dim flinkcaddoc As fLinkCADFile = New fLinkCADFile()
                If flinkcaddoc.ShowDialog() = DialogResult.OK Then

                    Dim oLinkedDoc As HyDrawSystem.LinkedDocument = flinkcaddoc.SelectedCADFile
                    Dim LinkedCollection As HyDrawSystem.LinkedDocuments = obj.LinkedData.LinkedGeometries
                    ' A missing geometry collection is created here, but it is only attached to
                    ' the symbol when the dialog returned a file.
                    If LinkedCollection Is Nothing Then LinkedCollection = New HyDrawSystem.LinkedDocuments
                    If oLinkedDoc IsNot Nothing Then
                        LinkedCollection.Add(oLinkedDoc)
                        obj.LinkedData.LinkedGeometries = LinkedCollection

                    End If
                End If
                flinkcaddoc.Dispose()
                oSymbolProperty.SavelinkedData(ent, obj.LinkedData)

                HyDrawPropertyGrid.SelectedObject = obj
                ' The system's entry for this entity is removed by its handle value before the
                ' entity's properties are read again. Removal comes first so that whatever
                ' ReadSymbolProperties builds is not removed straight after.
                oHydrwSystem.RemoveItembyID(ent.Handle.Value)
                ReadSymbolProperties(ent)

            End Using
        End If
    End Sub

    ''' <summary>
    ''' Links a library document to the selected symbol. The chosen file name is looked up through
    ''' ComponentData, and only the first matching row is added.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_DocumentFetchButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles HyDrawPropertyGrid.DocumentFetchButtonClick
        Dim obj As Object = HyDrawPropertyGrid.SelectedObject
        If Not obj Is Nothing Then
            Using DocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "FetchLinkedData", "FetchLinkedData", False)
                Dim shapeid As String = obj.Symbol.ShapeID
                Dim ent As Entity = GetEntityFromHandle(shapeid)
                FLinkDocument.SetResourceManager(resManager)
                Dim frmFLink As FLinkDocument = New FLinkDocument
                If frmFLink.ShowDialog() = DialogResult.OK Then
                    Dim strFileName As String = frmFLink.SelectedFileName
                    ' A blank or whitespace-only file name skips the lookup and leaves the linked
                    ' documents untouched.
                    If strFileName.Trim <> String.Empty Then
                        Dim LinkedDocs As HyDrawSystem.LinkedDocuments = obj.LinkedData.LinkedDocuments
                        If LinkedDocs Is Nothing Then LinkedDocs = New HyDrawSystem.LinkedDocuments
                        ' The data object is disposed straight after the query; only the returned
                        ' DataTable is used afterwards.
                        Dim ocdat As ComponentData = New ComponentData
                        Dim docData As DataTable = ocdat.GetDocuments(String.Empty, strFileName)
                        If Not ocdat Is Nothing Then
                            ocdat.Dispose()
                            ocdat = Nothing
                        End If
                        If docData IsNot Nothing Then
                            If docData.Rows.Count > 0 Then
                                LinkedDocs.Add(PopulateLinkedDoc(docData.Rows(0)))

                            End If
                        End If
                        ' This is assigned even when no row matched, so a symbol that had no
                        ' collection now gets an empty one.
                        obj.LinkedData.LinkedDocuments = LinkedDocs

                    End If
                End If
                frmFLink.Dispose()

                ' The save runs even after a cancelled dialog. Unlike the CAD-file handler, this
                ' one then refreshes the active system from the entity's ObjectId.
                oSymbolProperty.SavelinkedData(ent, obj.LinkedData)
                HyDrawPropertyGrid.SelectedObject = obj
                HyDrawObjectsManager.UpdateActiveHyDrawSystem(ent.ObjectId)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The picker is chosen by the property's InternalName: CavityName and Manufacturer get their
    ''' own dialogs, and any other name opens the master list filtered by that name. The form is
    ''' used late-bound through ShowDialog and SelectedItem.
    ''' </summary>
    Private Sub SelectFromList(ByRef PropertyChanged As PropertySpec)
        Dim frm As Object

        If PropertyChanged.InternalName = "CavityName" Then
            SelectCavity.SetResourceManager(resManager)
            frm = New SelectCavity()
        ElseIf PropertyChanged.InternalName = "Manufacturer" Then
            SelectManufacturer.SetResourceManager(resManager)
            frm = New SelectManufacturer()
        Else
            SelectFromMasterList.SetResourceManager(resManager)
            frm = New SelectFromMasterList(PropertyChanged.InternalName)
        End If

        If frm.ShowDialog = DialogResult.OK Then
            ' The value is pre-set to the current one, so if reading SelectedItem throws, the
            ' property keeps its old value. A cancelled dialog also leaves it unchanged.
            Dim StrName As String = PropertyChanged.Value
            Try
                StrName = frm.SelectedItem
            Catch ex As Exception

            End Try

            PropertyChanged.Value = StrName

        End If
    End Sub

    Private Sub ActiveHyDrawSystemUpdated(ByVal sender As Object, ByVal eDocument As Autodesk.AutoCAD.ApplicationServices.Document)
        ' Only acts while the system tab (index 1) is showing. Otherwise neither oHydrwSystem nor
        ' the grid changes here.
        If TabControl1.SelectedIndex = 1 Then
            oHydrwSystem = HyDrawObjectsManager.HyDSystemCol(oDocument.Window.Handle)
            HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
        End If
    End Sub
    Private Sub BlockEditingCommandEnded(ByVal sender As Object, ByVal e As CommandEventArgs)
        ' Any command whose global name ends in EDIT, such as REFEDIT, takes the first branch. It
        ' prefers the active system and falls back to the document's own system only outside
        ' reference-edit mode, so inside it the grid may end up cleared.
        If e.GlobalCommandName.EndsWith("EDIT") Or e.GlobalCommandName.ToUpperInvariant = "EDITSYMBOL" Then
            oHydrwSystem = HyDrawObjectsManager.ActiveHydrawSystem
            If oHydrwSystem Is Nothing Then
                If Not oSymbolProperty.IsRefEditMode(oDocument) Then
                    oHydrwSystem = HyDrawObjectsManager.HyDSystemCol(oDocument.Window.Handle)
                End If
            End If
        ElseIf e.GlobalCommandName.EndsWith("CLOSE") Then
            If Not oSymbolProperty.IsRefEditMode(oDocument) Then
                oHydrwSystem = HyDrawObjectsManager.HyDSystemCol(oDocument.Window.Handle)
            End If
        End If
        HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
    End Sub

    ''' <summary>
    ''' Returns ObjectId.Null outside a long transaction. During one, it returns the first direct
    ''' block reference of the block being edited.
    ''' </summary>
    Private Function GetSubSystemObjId() As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Dim longTrans As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Dim subSortableSystemId As Autodesk.AutoCAD.DatabaseServices.ObjectId
        longTrans = Autodesk.AutoCAD.ApplicationServices.Core.Application.LongTransactionManager.CurrentLongTransactionFor(oDocument)
        Using DocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = oDocument.Database.TransactionManager.StartTransaction
                Try

                    If longTrans <> Autodesk.AutoCAD.DatabaseServices.ObjectId.Null Then 'we are in LongTransaction
                        Dim lt As Autodesk.AutoCAD.DatabaseServices.LongTransaction

                        lt = longTrans.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite, False)
                        Dim OrgBtrObjId As ObjectId = lt.OriginBlock
                        Dim oBtr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord

                        oBtr = OrgBtrObjId.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead, False)
                        Dim objIdColl As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
                        ' If the origin block has no references, the index throws and the Catch
                        ' aborts. The function then returns the default Null id.
                        objIdColl = oBtr.GetBlockReferenceIds(True, False)
                        subSortableSystemId = objIdColl(0)
                    End If
                    tr.Commit()

                Catch ex As Exception
                    tr.Abort()
                End Try
            End Using
        End Using
        Return subSortableSystemId
    End Function
End Class
