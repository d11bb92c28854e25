Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.TransactionManager
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawSystem
Imports VestLocalization
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_DataInterface
Imports Vector2d = Autodesk.AutoCAD.Geometry.Vector2d
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_ObjectsManager

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Captures everything about the outgoing symbol that the replacement needs later: fills the
    ''' caller's dictionary with each attribute tag and its text point, stores its connected lines
    ''' and port positions in the shared fields, and returns the ITEM# text, or an empty string when
    ''' there is none or anything throws.
    ''' </summary>
    Private Function GetReplaceSymbolInfo(ByVal oReplaceSymbol As BlockReference, ByRef ReplacedSymbolDisplayPropLocationDict As Dictionary(Of String, Point3d)) As String
        If oReplaceSymbol Is Nothing Then Return String.Empty
        GetReplaceSymbolInfo = String.Empty

        ' Only reads are made here; any exception, including Add meeting a tag already in the
        ' caller's dictionary, aborts the transaction and returns whatever was gathered so far.
        Dim otrans As Autodesk.AutoCAD.DatabaseServices.Transaction = oDocument.Database.TransactionManager.StartTransaction
        Try

            oldPosition = oReplaceSymbol.GeometryExtentsBestFit

            Dim maxPoint As Point3d = oldPosition.MaxPoint
            Dim minPoint As Point3d = oldPosition.MinPoint
            Dim blockOldReference As New Point3d((minPoint.X + maxPoint.X) / 2, (minPoint.Y + maxPoint.Y) / 2, 0)

            If Not oReplaceSymbol Is Nothing Then
                Dim AttCol As AttributeCollection = oReplaceSymbol.AttributeCollection
                Dim attRefID As ObjectId
                Dim attref As AttributeReference
                For Each attRefID In AttCol
                    attref = otrans.GetObject(attRefID, OpenMode.ForRead)
                    ' ITEM# records AlignmentPoint, the anchor AutoCAD keeps for justified text,
                    ' while every other tag records its insertion Position.
                    If attref.Tag.ToUpperInvariant = "ITEM#" Then
                        GetReplaceSymbolInfo = CType(attref, DBText).TextString
                        ReplacedSymbolDisplayPropLocationDict.Add(attref.Tag.ToString, CType(attref, DBText).AlignmentPoint)
                    Else
                        ReplacedSymbolDisplayPropLocationDict.Add(attref.Tag.ToString, CType(attref, DBText).Position)
                    End If
                Next
                ' Taken before the old symbol goes away, because the lines' end points still sit
                ' on its ports and identify which port each line used.
                polyLineList = CCommand.GetConnectedLines(oDocument, oReplaceSymbol.ObjectId)
                '#Region "Get Ports Position by first Port text on Symbol"
                Dim btr As BlockTableRecord = otrans.GetObject(oReplaceSymbol.BlockTableRecord, OpenMode.ForRead)
                Dim ent As DBObject = Nothing
                Dim subBlock As BlockReference = Nothing
                Dim subBlockBTR As BlockTableRecord
                ' Ports are nested block references inside the symbol's definition, so the
                ' definition is walked rather than the drawing.
                For Each entId As ObjectId In btr
                    ent = otrans.GetObject(entId, OpenMode.ForRead)
                    If TypeOf ent Is BlockReference Then
                        subBlock = CType(ent, BlockReference)
                        Dim bounds As Extents3d = subBlock.GeometryExtentsBestFit()
                        Dim width As Double = (bounds.MaxPoint.X - bounds.MinPoint.X) * oReplaceSymbol.ScaleFactors(0)
                        Dim blkname As String = ""
                        ' A dynamic block reference usually points at an anonymous definition, so
                        ' its real name comes from the dynamic block table record.
                        If subBlock.IsDynamicBlock Then
                            subBlockBTR = otrans.GetObject(subBlock.DynamicBlockTableRecord, OpenMode.ForRead)
                            blkname = subBlockBTR.Name
                        Else
                            blkname = subBlock.Name
                        End If
                        If blkname.ToUpperInvariant = "PORT" Then
                            ' Converts from definition to drawing coordinates: a port at (2,0) in
                            ' a symbol inserted at (100,50) with scale 1 and no rotation lands at
                            ' (102,50,0).
                            Dim portPosition As Point3d = subBlock.Position.TransformBy(oReplaceSymbol.BlockTransform)

                            Dim portAttCol As AttributeCollection = subBlock.AttributeCollection
                            Dim attID As ObjectId
                            Dim att As AttributeReference
                            Dim strVal As String

                            For Each attID In portAttCol
                                att = otrans.GetObject(attID, OpenMode.ForRead)
                                If (att.Tag.ToUpperInvariant = "PORT_NAME") Then
                                    ' When two ports share a position, the first name found is
                                    ' kept.
                                    If Not (portsPositionDict.ContainsKey(portPosition)) Then
                                        portsPositionDict.Add(portPosition, CType(att, DBText).TextString.ToUpperInvariant)
                                    End If
                                    Dim point3dVal As New Point3d(portPosition.X, portPosition.Y, portPosition.Z)
                                    ' Only the first port name seen while PortText is blank is
                                    ' kept; Exit For leaves just this port's attribute loop, and
                                    ' the remaining ports are still added to the position
                                    ' dictionary.
                                    If PortText.Trim = String.Empty Then
                                        strVal = String.Empty
                                        PortText = CType(att, DBText).TextString.ToUpperInvariant
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
                '#End Region
            End If
            ' Committing a read-only transaction just ends it normally.
            otrans.Commit()
        Catch ex As System.Exception
            otrans.Abort()
        Finally
            otrans.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction and moves the old symbol's data onto the new one in a
    ''' fixed order: model data, then design data and links, then removes the old balloons before
    ''' redrawing accessory texts, accessory balloons and finally the symbol balloon.
    ''' </summary>
    Private Sub CopyPropToNewSymbol(ByVal actrans As Transaction, ByVal ReplacedSymbol As BlockReference, ByVal NewSymbol As BlockReference)

        Dim readProperty As HyDrawSystem.Properties
        'Model Data
        readProperty = oSymbolProperty.ReadSymbolProperties(ReplacedSymbol, "ModelData")
        ' The whole ModelData set is saved first so the display-text update below works against
        ' values already stored on the new symbol.
        oSymbolProperty.SaveSymbolProperties(NewSymbol, readProperty, "ModelData")

        'Update property if it is displayable
        For PropCount As Integer = 0 To readProperty.PropertyCount - 1
            If readProperty.Item(PropCount).Displayable = True Then
                ' If no existing display text on the new symbol could be updated, a new display
                ' property is added instead, so every displayable value ends up shown once.
                If Not oSymbolProperty.UpdateEntityDisplayText(actrans, NewSymbol, readProperty.Item(PropCount).Name, readProperty.Item(PropCount).InternalName, readProperty.Item(PropCount).Value) Then
                    oSymbolProperty.AddDisplayProperty(NewSymbol, readProperty.Item(PropCount).Value, readProperty.Item(PropCount).InternalName, True)
                End If
            End If
        Next

        'Design Data
        readProperty = oSymbolProperty.ReadSymbolProperties(ReplacedSymbol, "DesignData")
        oSymbolProperty.SaveSymbolProperties(NewSymbol, readProperty, "DesignData")

        'Linked Data
        Dim linkedData As LinkedData = oSymbolProperty.ReadLinkedData(ReplacedSymbol)
        oSymbolProperty.SavelinkedData(NewSymbol, linkedData)

        'Delete all balloons
        oSymbolProperty.DeleteAllBalloons(actrans, ReplacedSymbol)

        'Accessories
        Dim readaccessories As Accessories = oSymbolProperty.ReadAccessory(ReplacedSymbol)
        ' Slot index for the item-ID text, counting 0, 1, 2 in the collection's order; the third
        ' accessory is drawn in slot 2.
        Dim accsryPosition As Integer = 0
        Dim objSettings As HyDrawCAD2022_Utility.Settings
        ' Text size and balloon type come from the document's stored settings, not from the old
        ' symbol.
        objSettings = HyDrawCAD2022_Utility.CUtility.ReadData(oDocument)
        Dim settingTextSize As Double = objSettings.DisplayTextSize
        For Each oAccessory As Accessory In readaccessories
            oSymbolProperty.AddAccessoryItemIDText(NewSymbol.ObjectId, accsryPosition, oAccessory.ItemID.Value, settingTextSize, oAccessory.ShowItemID)
            oSymbolProperty.DrawAccssryBalloon(NewSymbol.ObjectId, oAccessory.NameID, True)
            accsryPosition += 1
        Next
        ' Saved after the texts and balloons are drawn, so the stored list matches what was
        ' placed.
        oSymbolProperty.SaveAccessories(NewSymbol, readaccessories)
        ' The symbol's own balloon is drawn last, with the configured balloon type.
        oSymbolProperty.DrawBalloon(actrans, NewSymbol, objSettings.BalloonType)
    End Sub

    ''' <summary>
    ''' Walks the PORT sub-blocks of the given symbol; for each port whose name was recorded from
    ''' the old symbol, it finds the first remaining connection string with the same port name and
    ''' moves that line's end onto this port.
    ''' </summary>
    Private Sub ConnectionReCreation(ByVal otrans As Transaction, ByVal oReplaceSymbol As BlockReference)

        Dim btr As BlockTableRecord = otrans.GetObject(oReplaceSymbol.BlockTableRecord, OpenMode.ForRead)
        Dim ent As DBObject = Nothing
        Dim subBlock As BlockReference = Nothing
        Dim subBlockBTR As BlockTableRecord
        For Each entId As ObjectId In btr
            ent = otrans.GetObject(entId, OpenMode.ForRead)
            If TypeOf ent Is BlockReference Then
                subBlock = CType(ent, BlockReference)
                Dim blkname As String = ""
                If subBlock.IsDynamicBlock Then
                    subBlockBTR = otrans.GetObject(subBlock.DynamicBlockTableRecord, OpenMode.ForRead)
                    blkname = subBlockBTR.Name
                Else
                    blkname = subBlock.Name
                End If
                If blkname.ToUpperInvariant = "PORT" Then
                    Dim portPosition As Point3d = subBlock.Position.TransformBy(oReplaceSymbol.BlockTransform)
                    Dim attCol As AttributeCollection = subBlock.AttributeCollection
                    Dim attID As ObjectId
                    Dim att As AttributeReference
                    For Each attID In attCol
                        att = otrans.GetObject(attID, OpenMode.ForRead)
                        ' This tag comparison is case-sensitive, unlike the upper-cased one in
                        ' GetReplaceSymbolInfo, so only a tag stored exactly as PORT_NAME matches
                        ' here.
                        If att.Tag = "PORT_NAME" Then
                            If portsPositionDict.ContainsValue(CType(att, DBText).TextString.ToUpperInvariant) Then
                                ' Exit For right after the redraw call leaves this loop before its
                                ' enumerator advances, which matters because ReDrawConnections
                                ' removes an entry from this same dictionary.
                                For Each portsVale As String In polyLineList.Values
                                    Dim portsValeSplit As String() = portsVale.Split(New Char() {"@"c})
                                    ' Every value must contain '@', or index 1 throws here with no
                                    ' handler in this method.
                                    PortText = portsValeSplit(1)
                                    If PortText.ToUpperInvariant = CType(att, DBText).TextString.ToUpperInvariant Then
                                        ' Port names match without regard to case; each port block
                                        ' reattaches at most one line, so several lines on one
                                        ' port name are shared out across ports with that name.
                                        ReDrawConnections(otrans, polyLineList, portsVale, portPosition)
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Finds the first line whose connection string equals strVal exactly and moves the end that
    ''' string names, vertex 0 for StartPoint and the last vertex otherwise, to the new port
    ''' position.
    ''' </summary>
    Private Sub ReDrawConnections(ByVal otrans As Transaction, ByVal ListColl As Dictionary(Of ObjectId, String), ByVal strVal As String, ByVal position As Point3d)
        For Each entityID As ObjectId In ListColl.Keys
            If ListColl.Item(entityID) = strVal Then
                Dim strSplit As String() = strVal.Split(New Char() {"@"c})
                Dim oPolyline As Polyline = CType(otrans.GetObject(entityID, OpenMode.ForRead), Polyline)
                If strSplit(0) = "StartPoint" Then
                    ' The polyline was opened for read, so it must be upgraded before a vertex can
                    ' change.
                    oPolyline.UpgradeOpen()
                    ' Only X and Y are used: a port at (102,50,0) becomes vertex (102,50), and the
                    ' polyline's own elevation is left as is.
                    oPolyline.SetPointAt(0, New Point2d(position.X, position.Y))
                Else
                    oPolyline.UpgradeOpen()
                    oPolyline.SetPointAt(oPolyline.NumberOfVertices - 1, New Point2d(position.X, position.Y))
                End If
                ' Removes from the shared polyLineList rather than ListColl; ConnectionReCreation
                ' passes that same dictionary, and the Exit For below stops enumerating its keys
                ' straight after the removal.
                polyLineList.Remove(entityID)
                ' Once the end has moved, the line is rebuilt as right-angle segments from its new
                ' end point.
                CCommand.ChangeToRightAngleConnections(oDocument, oPolyline)
                oPolyline.RecordGraphicsModified(True)
                oPolyline.Dispose()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Accepts exactly one picked or preselected object; any other count does nothing, and every
    ''' exception, including a Nothing selection set, is swallowed without a message.
    ''' </summary>
    <CommandMethod("SearchFromLibrary", CommandFlags.UsePickSet)>
    Public Sub FetchModel()
        Try
            oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oSymbolProperty = New SymbolProperty(oDocument)

            Dim oSelectedSet As ObjectIdCollection =
                CCommand.SelectSymbolsPortConnectionLinesWithActiveSelection(oDocument, False, True, True, True, False,
                                                              resManager.GetString("SelectSymbolOrConnection"))

            If (oSelectedSet.Count = 1) Then
                Dim oCompObject = New Object
                ' Falls back to the system registered for this document window's handle.
                Dim oSystem As HyDrawSystem.HyDSystem = oHydrwSystem
                If (oSystem Is Nothing) Then
                    oSystem = HyDrawObjectsManager.HyDSystemCol.Item(oDocument.Window.Handle)
                End If
                ' Objects are looked up by their database handle; an object the system doesn't
                ' know is classified and read from the drawing below.
                oCompObject = oSystem.GetItembyID(oSelectedSet.Item(0).Handle.Value)
                If oCompObject Is Nothing Then
                    ' This transaction exists only to test the entity's type, and it is disposed
                    ' before ReadData runs.
                    Dim actrans As Autodesk.AutoCAD.DatabaseServices.Transaction = oTransactionManager.StartTransaction
                    Dim oEnt As Entity = CType(actrans.GetObject(oSelectedSet.Item(0), OpenMode.ForRead), Entity)
                    ' The port test comes before the connector test, and anything that is neither
                    ' is treated as a component.
                    If oSymbolProperty.IsPortSymbol(oEnt) = True Then
                        oCompObject = New HyDrawSystem.Port
                    ElseIf oSymbolProperty.IsHyDrawConnector(oEnt) Then
                        oCompObject = New HyDrawSystem.Connection
                    Else
                        oCompObject = New HyDrawSystem.Component
                    End If
                    actrans.Dispose()
                    oSymbolProperty.ReadData(oSelectedSet.Item(0), oCompObject)
                End If
                ModelDataFetch(oCompObject)
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same single-pick pattern, but the fallback to the active system also applies when the
    ''' current system doesn't know the handle, and an unknown object is always read as a component.
    ''' </summary>
    <CommandMethod("EditAccessories", CommandFlags.UsePickSet)>
    Public Sub EditAccessories()
        Try
            oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oSymbolProperty = New SymbolProperty(oDocument)

            Dim oSelectedSet As ObjectIdCollection =
                CCommand.SelectSymbolsPortConnectionLinesWithActiveSelection(oDocument, False, True, True, False, True,
                                                              resManager.GetString("SelectSymbol"))

            If oSelectedSet IsNot Nothing Then
                If (oSelectedSet.Count = 1) Then
                    Dim oCompObject = New Object
                    Dim oSystem As HyDrawSystem.HyDSystem = oHydrwSystem
                    If (oSystem Is Nothing OrElse oSystem.GetItembyID(oSelectedSet.Item(0).Handle.Value) Is Nothing) Then
                        oSystem = HyDrawObjectsManager.ActiveHydrawSystem
                    End If
                    oCompObject = oSystem.GetItembyID(oSelectedSet.Item(0).Handle.Value)
                    If oCompObject Is Nothing Then
                        oCompObject = New HyDrawSystem.Component()
                        oSymbolProperty.ReadData(oSelectedSet.Item(0), oCompObject)
                    End If
                    oacc = New FManageAccessories(oCompObject)
                    ' Blocks until the accessories dialog closes, with the AutoCAD main window as
                    ' its owner.
                    ShowModalDialog(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle, oacc, True)
                    oacc = Nothing
                End If
            End If
        Catch ex As System.Exception
        End Try
    End Sub


    ''' <summary>
    ''' Links a chosen CAD file to one selected symbol or port; connection lines are rejected before
    ''' the dialog opens.
    ''' </summary>
    <CommandMethod("SelectCADFiles", CommandFlags.UsePickSet)>
    Public Sub FetchCADFile()
        Try
            oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oSymbolProperty = New SymbolProperty(oDocument)

            Dim oSelectedSet As ObjectIdCollection = CCommand.SelectSymbolsPortConnectionLinesWithActiveSelection(oDocument, False, True, True,
                                                                                                 True, False, "Select Symbol")

            If oSelectedSet.Count = 1 Then
                Dim oCompObject = New Object
                Dim oSystem As HyDrawSystem.HyDSystem = oHydrwSystem
                If (oSystem Is Nothing) Then
                    oSystem = HyDrawObjectsManager.HyDSystemCol.Item(oDocument.Window.Handle)
                End If

                oCompObject = oSystem.GetItembyID(oSelectedSet.Item(0).Handle.Value)
                Dim otrans As Autodesk.AutoCAD.DatabaseServices.Transaction = oTransactionManager.StartTransaction
                ' Opened for write and kept open across the dialog, since the linked data is saved
                ' onto this entity afterwards.
                Dim oSeletedent As Entity = CType(otrans.GetObject(oSelectedSet.Item(0), OpenMode.ForWrite), Entity)
                If (oSymbolProperty.IsHyDrawConnector(oSeletedent) = True) Then
                    otrans.Dispose()
                    Exit Sub
                End If

                If oCompObject Is Nothing Then
                    If oSymbolProperty.IsPortSymbol(oSeletedent) = True Then
                        oCompObject = New HyDrawSystem.Port
                    Else
                        oCompObject = New HyDrawSystem.Component
                    End If
                    oSymbolProperty.ReadData(oSelectedSet.Item(0), oCompObject)
                End If

                fLinkCADFile.SetResourceManager(resManager)
                Dim objFLinkCADFile As New fLinkCADFile
                Dim oLinkDocument As LinkedDocument
                Dim oLinkedGeometries As LinkedDocuments
                ' On Cancel nothing is added, but the existing linked data is still saved back
                ' below.
                If (objFLinkCADFile.ShowDialog() = DialogResult.OK) Then
                    oLinkDocument = objFLinkCADFile.SelectedCADFile
                    ' oCompObject is typed as Object, so LinkedData and its members are resolved
                    ' late, at run time.
                    oLinkedGeometries = oCompObject.LinkedData.LinkedGeometries

                    ' A component without geometries yet gets a new collection, so the first link
                    ' creates the list.
                    If (oLinkedGeometries Is Nothing) Then
                        oLinkedGeometries = New LinkedDocuments
                    End If
                    If Not oLinkDocument Is Nothing Then
                        oLinkedGeometries.Add(oLinkDocument)
                        oCompObject.LinkedData.LinkedGeometries = oLinkedGeometries
                    End If
                End If
                objFLinkCADFile.Dispose()
                ' Runs whether or not the dialog returned OK.
                oSymbolProperty.SavelinkedData(oSeletedent, oCompObject.LinkedData)
                otrans.Commit()
                otrans.Dispose()
            End If

        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Links a document to one selected symbol or port: the dialog gives a file name, the document
    ''' record for it is looked up, and the first matching row is appended to the object's linked
    ''' documents.
    ''' </summary>
    <CommandMethod("SelectDocuments", CommandFlags.UsePickSet)>
    Public Sub FetchDocument()
        Try
            oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oSymbolProperty = New SymbolProperty(oDocument)

            Dim oSelectedSet As ObjectIdCollection =
                CCommand.SelectSymbolsPortConnectionLinesWithActiveSelection(oDocument, False, True, True,
                                                              True, False, "Select Symbol")

            If (oSelectedSet.Count = 1) Then
                Dim oCompObject = New Object
                Dim oSystem As HyDrawSystem.HyDSystem = oHydrwSystem
                If (oSystem Is Nothing) Then
                    oSystem = HyDrawObjectsManager.HyDSystemCol.Item(oDocument.Window.Handle)
                End If
                oCompObject = oSystem.GetItembyID(oSelectedSet.Item(0).Handle.Value)
                ' Read access suffices here; the transaction only serves the type checks and is
                ' disposed before the dialog opens.
                Dim otrans As Autodesk.AutoCAD.DatabaseServices.Transaction = oTransactionManager.StartTransaction
                Dim oSeletedent As Entity = CType(otrans.GetObject(oSelectedSet.Item(0), OpenMode.ForRead), Entity)
                If (oSymbolProperty.IsHyDrawConnector(oSeletedent) = True) Then
                    otrans.Dispose()
                    Exit Sub
                End If

                If oCompObject Is Nothing Then
                    If oSymbolProperty.IsPortSymbol(oSeletedent) = True Then
                        oCompObject = New HyDrawSystem.Port
                    Else
                        oCompObject = New HyDrawSystem.Component
                    End If

                    oSymbolProperty.ReadData(oSelectedSet.Item(0), oCompObject)
                End If
                otrans.Dispose()

                FLinkDocument.SetResourceManager(resManager)
                Dim objFLinkDocument As New FLinkDocument
                If (objFLinkDocument.ShowDialog() = DialogResult.OK) Then
                    Dim oSelectedFilename As String = objFLinkDocument.SelectedFileName

                    ' A blank or whitespace-only name leaves the linked documents untouched.
                    If (oSelectedFilename.Trim <> String.Empty) Then
                        Dim oLinkedDoc As LinkedDocuments
                        oLinkedDoc = oCompObject.LinkedData.LinkedDocuments
                        If (oLinkedDoc Is Nothing) Then
                            oLinkedDoc = New LinkedDocuments
                        End If

                        Dim oCompData As New ComponentData
                        Dim oTable As DataTable = oCompData.GetDocuments("", oSelectedFilename)
                        ' The data object is disposed right after the query; the returned table is
                        ' still used below.
                        If Not oCompData Is Nothing Then
                            oCompData.Dispose()
                            oCompData = Nothing
                        End If
                        If oTable IsNot Nothing Then
                            ' Only the first matching row is linked; with zero rows nothing is
                            ' added, but the collection, possibly new and empty, is still assigned
                            ' below.
                            If oTable.Rows.Count > 0 Then
                                oLinkedDoc.Add(PopulateLinkedDoc(oTable.Rows(0)))
                            End If
                        End If

                        ' Writes the updated collection onto the object's linked data and stores it on the symbol.
                        oCompObject.LinkedData.LinkedDocuments = oLinkedDoc
                        oSymbolProperty.SavelinkedData(oSeletedent, oCompObject.LinkedData)
                    End If
                End If
                objFLinkDocument.Dispose()
            End If
        Catch ex As System.Exception
        End Try
    End Sub


End Class
