Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports HyDrawSystem
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_Connections
Imports HyDrawCAD2022_Utility.CADUtiltyFunctions
Imports VestLocalization.VestLocalization.Localization

Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication

#Region "Event"
    ''' <summary>
    ''' Routes an item-ID change to the list table that matches the changed object, passing its
    ''' shape ID, the changed property and the "Comp" source tag. Nothing is updated while
    ''' ASSIGNITEMID, ASSIGNHOSEID or PASTECLIP is the running command. The empty Catch swallows any
    ''' exception from the checks or the table updates, so a failed update never reaches the raiser
    ''' of the event.
    ''' </summary>
    Private Shared Sub oHydrwSystem_ObjectItemIDChanged(ByVal sender As Object, ByVal e As ObjectPropertyChangedEventArgs) Handles ActiveHydrawSystem.ObjectItemIDChanged
        Try
            If ActiveDWGDocument.CommandInProgress.ToUpper.Equals("ASSIGNITEMID") Then Exit Sub
            If ActiveDWGDocument.CommandInProgress.ToUpper.Equals("ASSIGNHOSEID") Then Exit Sub
            If ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PASTECLIP") Then Exit Sub
            ' The tests run in order and the first match wins. Ports go to the port list; anything
            ' whose ComponentGroup property is "Hose" updates both the hose list and the part
            ' list; connections, detected by the object's type name, go to the connector list;
            ' everything else goes to the part list.
            If e.ObjectChanged.componenttype = "Port" Then
                UpdatePortListTable(e.ObjectChanged.Symbol.shapeID, e.PropertyChanged, "Comp")
            ElseIf e.ObjectChanged.InternalProperties.Item("ComponentGroup").Value = "Hose" Then
                UpdateHoseListTable(e.ObjectChanged.Symbol.shapeID, e.PropertyChanged, "Comp")
                UpdatePartListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, "Comp")
            ElseIf e.ObjectChanged.ToString = "HyDrawSystem.Connection" Then
                UpdateConnectorListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, "Comp")
            Else
                UpdatePartListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, "Comp")
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same dispatch as the item-ID handler, but skips PURGEPROPS, PURGEPRICE and
    ''' PASTECLIP instead. There is no Try block here, so an exception from a lookup or an update
    ''' propagates to the code that raised the event.
    ''' </summary>
    Private Shared Sub oHydrwSystem_ObjectModelDataValeChanged(ByVal sender As Object, ByVal e As ObjectPropertyChangedEventArgs) Handles ActiveHydrawSystem.ObjectModelDataValeChanged
        If ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PURGEPROPS") Then Exit Sub
        If ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PURGEPRICE") Then Exit Sub
        If ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PASTECLIP") Then Exit Sub
        If e.ObjectChanged.componenttype = "Port" Then
            UpdatePortListTable(e.ObjectChanged.Symbol.shapeID, e.PropertyChanged, "Comp")
        ElseIf e.ObjectChanged.InternalProperties.Item("ComponentGroup").Value = "Hose" Then
            UpdateHoseListTable(e.ObjectChanged.Symbol.shapeID, e.PropertyChanged, "Comp")
            UpdatePartListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, "Comp")
        ElseIf e.ObjectChanged.ToString = "HyDrawSystem.Connection" Then
            UpdateConnectorListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, "Comp")
        Else
            UpdatePartListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, "Comp")
        End If
    End Sub

    ''' <summary>
    ''' Subscribed to the event but takes no action.
    ''' </summary>
    Private Shared Sub oHydrwSystem_ObjectPhysicalConnectionChanged(ByVal sender As Object, ByVal e As ObjectPropertyChangedEventArgs) Handles ActiveHydrawSystem.ObjectPhysicalConnectionChanged
    End Sub

    ''' <summary>
    ''' Subscribed to the event but takes no action.
    ''' </summary>
    Private Shared Sub oHydrwSystem_ObjectSymbolTypeChanged(ByVal sender As Object, ByVal e As ObjectPropertyChangedEventArgs) Handles ActiveHydrawSystem.ObjectSymbolTypeChanged
    End Sub

    ''' <summary>
    ''' System accessories have no shape, so Nothing is passed as the shape ID and the source tag is
    ''' "SYS" joined to the accessory's NameID; for example, NameID "A1" gives "SYSA1". Unlike the
    ''' model-data handler, this one runs during every command.
    ''' </summary>
    Private Shared Sub oHydrwSystem_SystemAccesryItemIDChanged(ByVal sender As Object, ByVal e As AccesryPropertyChangedEventArgs) Handles ActiveHydrawSystem.SystemAccesryItemIDChanged
        UpdatePartListTable(Nothing, e.PropertyChanged, "SYS" & e.AccessryChanged.NameID)
    End Sub

    ''' <summary>
    ''' Skips the update only during PURGEPROPS and PURGEPRICE, then updates the part list with the
    ''' same "SYS"+NameID tag as the item-ID handler.
    ''' </summary>
    Private Shared Sub oHydrwSystem_SystemAccesryModelDataChanged(ByVal sender As Object, ByVal e As AccesryPropertyChangedEventArgs) Handles ActiveHydrawSystem.SystemAccesryModelDataChanged
        If ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PURGEPROPS") Then Exit Sub
        If ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PURGEPRICE") Then Exit Sub
        UpdatePartListTable(Nothing, e.PropertyChanged, "SYS" & e.AccessryChanged.NameID)
    End Sub
#End Region
    ''' <summary>
    ''' Mirrors the texts that belong to one entity in place, each about its own centre line, so
    ''' that they read correctly after the geometry has been mirrored. For symbol blocks, the method
    ''' may first give the reference a private copy of its definition, then mirrors its attributes,
    ''' nested port-name attributes, MText and DBText. For envelope or connector polylines, it
    ''' mirrors the display texts found through their stored handles. Terminator blocks are left
    ''' untouched.
    ''' </summary>
    Private Sub MirrorSingleSymbol(ByVal oEntity As Entity, ByVal acTrans As Transaction, ByVal oMiirrorText As Boolean, ByVal IsChildSymbol As Boolean, ByVal oRotation As Double, ByVal IsErased As Boolean, oSymbolProperty As SymbolProperty, oConnectionProperty As ConnectionProperties, oCollecion As ObjectIdCollection)
        Dim oStartPoint, oEndPoint As Point3d
        Dim isFlipY As Boolean
        If TypeOf (oEntity) Is BlockReference Then
            If Not (oSymbolProperty.IsHyDrawTerminator(oEntity)) Then

                Dim oBlkRef As BlockReference
                oBlkRef = oEntity
                Dim acBlkTbLRcd As BlockTableRecord
                acBlkTbLRcd = acTrans.GetObject(oBlkRef.BlockTableRecord, OpenMode.ForWrite)
                If IsChildSymbol Then
                    ' GetBlockReferenceIds(True, False) counts only direct references. A child
                    ' symbol gets its own copy of the definition whenever any reference exists, so
                    ' that mirroring the inner entities cannot change other symbols sharing that
                    ' definition.
                    If Not (acBlkTbLRcd.GetBlockReferenceIds(True, False).Count <= 0) Then
                        ' The definition is written to a temporary database and inserted back. The
                        ' returned record becomes this reference's definition and gets a GUID name
                        ' so it cannot collide with an existing block name. Definitions named
                        ' "Port" are never copied, but the temporary database is still disposed.
                        Dim oTmpdb As Database = ActiveDWGDocument.Database.Wblock(acBlkTbLRcd.ObjectId)
                        If Not acBlkTbLRcd.Name = "Port" Then
                            Dim objID As ObjectId
                            objID = ActiveDWGDocument.Database.Insert(String.Empty, oTmpdb, True)
                            oBlkRef.UpgradeOpen()
                            oBlkRef.BlockTableRecord = objID
                            acBlkTbLRcd = acTrans.GetObject(objID, OpenMode.ForWrite)
                            acBlkTbLRcd.Name = System.Guid.NewGuid().ToString
                        End If
                        oTmpdb.Dispose()
                    End If
                Else
                    ' When the symbol is erased and texts are mirrored, the definition is used as
                    ' it is, without a copy.
                    If IsErased And oMiirrorText Then

                    Else
                        ' A top-level symbol is copied only when more than one reference shares
                        ' its definition; a sole reference is edited in place.
                        If (acBlkTbLRcd.GetBlockReferenceIds(True, False).Count > 1) Then
                            Dim oTmpdb As Database = ActiveDWGDocument.Database.Wblock(acBlkTbLRcd.ObjectId)
                            If Not acBlkTbLRcd.Name = "Port" Then
                                Dim objID As ObjectId
                                objID = ActiveDWGDocument.Database.Insert(String.Empty, oTmpdb, True)
                                oBlkRef.UpgradeOpen()
                                oBlkRef.BlockTableRecord = objID
                                acBlkTbLRcd = acTrans.GetObject(objID, OpenMode.ForWrite)
                                acBlkTbLRcd.Name = System.Guid.NewGuid().ToString
                            End If
                            oTmpdb.Dispose()
                        End If
                    End If
                End If

                ' GetFlipAxis reads the rotation stored by an earlier pass before
                ' SaveRotationInXData below overwrites it. The order matters: the comparison needs
                ' the previous value.
                GetFlipAxis(oRotation, isFlipY, oBlkRef)
                ' The values are compared as strings, so only an exact 0 or the exact text of
                ' Math.PI is saved.
                If oRotation.ToString = Math.PI.ToString Or oRotation.ToString = "0" Then SaveRotationInXData(oBlkRef, oRotation.ToString)

                Dim oLstAttr As New Collection
                Dim oLine3d As Line3d
                Dim oAttCol As AttributeCollection
                ' The mirror axis passes through the centre of each attribute's extents. For
                ' example, with extents from (0,0) to (10,4), a non-Y flip uses the vertical line
                ' x=5 from (5,0) to (5,4), while a Y flip uses the horizontal line y=2 from (0,2)
                ' to (10,2). Either way the text stays in the same box.
                If oMiirrorText Or IsChildSymbol Then

                    oAttCol = oBlkRef.AttributeCollection
                    For Each oID As ObjectId In oAttCol
                        Dim oAttRef As AttributeReference = acTrans.GetObject(oID, OpenMode.ForWrite)
                        ' Attributes with empty text are skipped.
                        If oAttRef.TextString = "" Then Continue For
                        Dim oExt As Autodesk.AutoCAD.DatabaseServices.Extents3d = oAttRef.GeometricExtents
                        Dim oMinPoint As Point3d = oExt.MinPoint
                        Dim oMaxPoint As Point3d = oExt.MaxPoint

                        If isFlipY Then
                            oStartPoint = New Point3d(oExt.MinPoint.X, oExt.MinPoint.Y + (oExt.MaxPoint.Y - oExt.MinPoint.Y) / 2, 0)
                            oEndPoint = New Point3d(oExt.MaxPoint.X, oStartPoint.Y, 0)
                        Else
                            oStartPoint = New Point3d(oExt.MinPoint.X + (oExt.MaxPoint.X - oExt.MinPoint.X) / 2, oExt.MinPoint.Y, 0)
                            oEndPoint = New Point3d(oStartPoint.X, oExt.MaxPoint.Y, 0)
                        End If
                        oLine3d = New Line3d(oStartPoint, oEndPoint)
                        Dim oMirrorMat As Matrix3d = Matrix3d.Mirroring(oLine3d)
                        oAttRef.TransformBy(oMirrorMat)
                    Next
                End If


                Dim acEnt As Entity
                ' Walks the entities of the definition, which may now be the private copy, with
                ' each entity opened for write.
                For Each objID In acBlkTbLRcd
                    acEnt = acTrans.GetObject(objID, OpenMode.ForWrite)
                    If TypeOf acEnt Is BlockReference Then
                        Dim oEntBlkRef As BlockReference = acEnt
                        Dim acName As String = ""
                        ' Dynamic block references point to anonymous records, so the name is
                        ' taken from the dynamic definition. That lets a dynamic "Port" block
                        ' still match the case-insensitive test below.
                        If oEntBlkRef.IsDynamicBlock Then
                            Dim acBlkTblRec2 As BlockTableRecord
                            acBlkTblRec2 = acTrans.GetObject(oEntBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                            acName = acBlkTblRec2.Name
                        Else
                            acName = oEntBlkRef.Name
                        End If
                        ' Inside a nested port, only the PORT_NAME attribute is mirrored, using
                        ' the same centre-line rule as the symbol's own attributes.
                        If acName.ToUpperInvariant = "PORT" Then
                            oLstAttr = New Collection
                            oAttCol = oEntBlkRef.AttributeCollection
                            For Each oID As ObjectId In oAttCol
                                Dim oAttRef As AttributeReference = acTrans.GetObject(oID, OpenMode.ForWrite)
                                If oAttRef.Tag.ToUpperInvariant = "PORT_NAME" Then
                                    If oAttRef.TextString = "" Then Continue For
                                    Dim oExt As Autodesk.AutoCAD.DatabaseServices.Extents3d = oAttRef.GeometricExtents
                                    Dim oMinPoint As Point3d = oExt.MinPoint
                                    Dim oMaxPoint As Point3d = oExt.MaxPoint
                                    If isFlipY Then
                                        oStartPoint = New Point3d(oMinPoint.X, oMinPoint.Y + (oMaxPoint.Y - oMinPoint.Y) / 2, 0)
                                        oEndPoint = New Point3d(oMaxPoint.X, oStartPoint.Y, 0)
                                    Else
                                        oStartPoint = New Point3d(oMinPoint.X + (oMaxPoint.X - oMinPoint.X) / 2, oMinPoint.Y, 0)
                                        oEndPoint = New Point3d(oStartPoint.X, oMaxPoint.Y, 0)
                                    End If
                                    oLine3d = New Line3d(oStartPoint, oEndPoint)
                                    Dim oMirrorMat As Matrix3d = Matrix3d.Mirroring(oLine3d)
                                    oAttRef.TransformBy(oMirrorMat)
                                End If
                            Next
                        End If
                    ElseIf TypeOf acEnt Is MText Then
                        ' MText is mirrored geometrically about its extents' centre line.
                        Dim oText As MText = acEnt
                        Dim oExt As Autodesk.AutoCAD.DatabaseServices.Extents3d = oText.GeometricExtents
                        Dim oMinPoint As Point3d = oExt.MinPoint
                        Dim oMaxPoint As Point3d = oExt.MaxPoint
                        If isFlipY Then
                            oStartPoint = New Point3d(oMinPoint.X, oMinPoint.Y + (oMaxPoint.Y - oMinPoint.Y) / 2, 0)
                            oEndPoint = New Point3d(oMaxPoint.X, oStartPoint.Y, 0)
                        Else
                            oStartPoint = New Point3d(oMinPoint.X + (oMaxPoint.X - oMinPoint.X) / 2, oMinPoint.Y, 0)
                            oEndPoint = New Point3d(oStartPoint.X, oMaxPoint.Y, 0)
                        End If
                        oLine3d = New Line3d(oStartPoint, oEndPoint)
                        Dim oMirrorMat As Matrix3d = Matrix3d.Mirroring(oLine3d)
                        oText.TransformBy(oMirrorMat)
                    ElseIf TypeOf acEnt Is DBText Then
                        ' DBText is not transformed; its mirror flag for the chosen axis is set to
                        ' True. This sets the flag rather than toggling it, so running it a second
                        ' time leaves the text unchanged.
                        Dim oText As DBText = acEnt
                        If isFlipY Then
                            oText.IsMirroredInY = True
                        Else
                            oText.IsMirroredInX = True
                        End If
                    End If

                Next

            End If

        ElseIf TypeOf oEntity Is Polyline Then
            Dim ids As Collection
            ' Display-text handles come from the envelope data or from the connector data,
            ' depending on what the polyline is.
            If oSymbolProperty.IsEnvelope(oEntity) Then
                ids = oSymbolProperty.GetEnvDisplayTextHandles(oEntity)
            ElseIf oSymbolProperty.IsHyDrawConnector(oEntity) Then
                ids = oConnectionProperty.GetConnectionDisplayTextHandles(oEntity)
            End If
            If oMiirrorText Or IsChildSymbol Then

                For Each dispTextHandles As String In ids
                    Dim enHandle As String = String.Empty
                    Dim dubText As String = String.Empty
                    Dim nullid As ObjectId = ObjectId.Null
                    Dim returnValue As IntPtr
                    Try
                        ' Each handle string is parsed as a decimal Int64 and looked up in the
                        ' active document. A parse or lookup failure is swallowed, the ID stays
                        ' Null, and that text is skipped.
                        nullid = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Handle(CLng(dispTextHandles)), CInt(returnValue))
                    Catch ex As System.Exception
                    End Try
                    If Not nullid.IsNull Then
                        Dim aecEntity As Entity = acTrans.GetObject(nullid, OpenMode.ForWrite)
                        If TypeOf aecEntity Is DBText Then
                            Dim oDBtext As DBText = aecEntity
                            enHandle = oSymbolProperty.GetEnvHandleOfDisplayText(oDBtext)
                            dubText = GetInternalNameofDBText(oDBtext)
                        ElseIf TypeOf aecEntity Is MText Then
                            Dim mText As MText = aecEntity
                            enHandle = oConnectionProperty.GetLineHandleOfDispText(mText)
                        End If
                        ' For an erased entity, a text is mirrored only if its ID is in
                        ' oCollecion. Otherwise it must belong to this polyline by handle and must
                        ' not be the ITEMID or ACCESSORYID… text. MText has no internal name here,
                        ' so only its handle is checked.
                        Dim isTextForErasedEnvel As Boolean = False
                        If IsErased Then
                            If oCollecion.Contains(nullid) Then
                                isTextForErasedEnvel = True
                            Else
                                isTextForErasedEnvel = False
                            End If
                        Else
                            If Not dubText.ToUpperInvariant = "ITEMID" And Not dubText.ToUpperInvariant.StartsWith("ACCESSORYID") And enHandle = oEntity.Handle.Value.ToString Then
                                isTextForErasedEnvel = True
                            Else
                                isTextForErasedEnvel = False
                            End If
                        End If
                        If isTextForErasedEnvel = True Then
                            ' Here the axis comes straight from oRotation rather than from
                            ' GetFlipAxis. Any positive rotation mirrors about the horizontal
                            ' centre line, and zero or a negative value mirrors about the vertical
                            ' one.
                            If oRotation > 0 Then
                                isFlipY = True
                            Else
                                isFlipY = False
                            End If
                            Dim oExt As Autodesk.AutoCAD.DatabaseServices.Extents3d = aecEntity.GeometricExtents
                            Dim oMinPoint As Point3d = oExt.MinPoint
                            Dim oMaxPoint As Point3d = oExt.MaxPoint


                            If isFlipY Then
                                oStartPoint = New Point3d(oMinPoint.X, oMinPoint.Y + (oMaxPoint.Y - oMinPoint.Y) / 2, 0)
                                oEndPoint = New Point3d(oMaxPoint.X, oStartPoint.Y, 0)
                            Else
                                oStartPoint = New Point3d(oMinPoint.X + (oMaxPoint.X - oMinPoint.X) / 2, oMinPoint.Y, 0)
                                oEndPoint = New Point3d(oStartPoint.X, oMaxPoint.Y, 0)
                            End If
                            Dim oLine3d As New Line3d(oStartPoint, oEndPoint)
                            Dim oMirrorMat As Matrix3d = Matrix3d.Mirroring(oLine3d)
                            aecEntity.TransformBy(oMirrorMat)

                        End If

                    End If

                Next
            End If

        End If
    End Sub


    ''' <summary>
    ''' Chooses the mirror axis from the requested rotation and the rotation previously saved in
    ''' XData. With a non-zero X scale and a positive rotation, a saved value equal to it gives a
    ''' vertical axis and anything else gives a horizontal one. For example, rotation π with π
    ''' already saved gives IsFlipY False. With rotation 0, a saved π gives a horizontal axis. A
    ''' zero X scale or a negative rotation always gives a vertical axis.
    ''' </summary>
    Private Sub GetFlipAxis(ByVal oRotation As Double, ByRef IsFlipY As Boolean, ByVal oBlkRef As BlockReference)
        Dim rot As String = ReadRotationFromXData(oBlkRef)
        If oBlkRef.ScaleFactors.X <> 0 And oRotation > 0 Then
            If rot = oRotation.ToString Then
                IsFlipY = False
            Else
                IsFlipY = True
            End If
        ElseIf oBlkRef.ScaleFactors.X <> 0 And oRotation = 0 Then
            If rot = Math.PI.ToString Then
                IsFlipY = True
            Else
                IsFlipY = False
            End If
        Else
            IsFlipY = False
        End If

    End Sub


    ''' <summary>
    ''' Returns the string that GetStrFromBuffer builds from the "HyDrawRotation" XData, which is
    ''' written as a rotation string by SaveRotationInXData. GetFlipAxis compares this text against
    ''' oRotation.ToString.
    ''' </summary>
    Private Function ReadRotationFromXData(ByVal oEntity As BlockReference) As String
        Dim xDataKey As String = "HyDrawRotation"
        Dim data As ResultBuffer
        data = oEntity.GetXDataForApplication(xDataKey)
        Return GetStrFromBuffer(data)
    End Function


End Class
