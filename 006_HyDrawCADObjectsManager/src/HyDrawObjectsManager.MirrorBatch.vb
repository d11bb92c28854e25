Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Text
Imports HyDrawCAD_Connections
Imports HyDrawCAD_InsertSymbol
Imports Autodesk.AutoCAD.Colors

Partial Public Class HyDrawObjectsManager
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' Stores the rotation text on the symbol as UTF-8 bytes in one binary chunk under the
    ''' "HyDrawRotation" application. Setting XData with a buffer for one application replaces only
    ''' that application's data on the entity. Any exception aborts the transaction, so the symbol
    ''' keeps its previous rotation data.
    ''' </summary>
    Private Sub SaveRotationInXData(ByVal oSymbol As BlockReference, ByVal oRotation As String)
        Dim AppName = "HyDrawRotation"
        Using Trans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction
            Try
                ' Check for application IDs 
                Dim RegAppTab As RegAppTable = Trans.GetObject(ActiveDWGDocument.Database.RegAppTableId, OpenMode.ForWrite)
                ' AutoCAD rejects XData for an application name that is not in the RegApp table,
                ' so the name is registered once per drawing before the buffer is attached.
                If RegAppTab.Has(AppName) = False Then
                    Dim RegAppTabRec As New RegAppTableRecord
                    RegAppTabRec.Name = AppName
                    RegAppTab.Add(RegAppTabRec)
                    Trans.AddNewlyCreatedDBObject(RegAppTabRec, True)
                End If

                Dim oXDataEntity As ResultBuffer = New ResultBuffer()
                oXDataEntity.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, AppName))
                Dim ascEncoding As New System.Text.UTF8Encoding
                oXDataEntity.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, ascEncoding.GetBytes(oRotation)))

                ' The symbol arrives already open for read from the caller. It is upgraded only
                ' for the assignment and then downgraded, so the caller gets it back in the same
                ' open state.
                oSymbol.UpgradeOpen()
                oSymbol.XData = oXDataEntity
                oSymbol.DowngradeOpen()
                Trans.Commit()
            Catch ex As Exception
                Trans.Abort()
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Reads the "HyDrawEnvText" XData, turns it into a string with GetStrFromBuffer and parses it
    ''' as XML. It returns the value of the first IntName element found at any depth. For example,
    ''' &lt;P&gt;&lt;IntName&gt;E1&lt;/IntName&gt;&lt;/P&gt; gives "E1". It returns an empty string
    ''' when there is no XData, no IntName element, or when parsing throws, because all exceptions
    ''' are swallowed.
    ''' </summary>
    Private Function GetInternalNameofDBText(ByVal propText As DBText) As String
        'get internal name from property text
        Try
            Dim xData As ResultBuffer = propText.GetXDataForApplication("HyDrawEnvText")
            If xData IsNot Nothing Then
                Dim strFromBuiffer = GetStrFromBuffer(xData)
                Dim xDoc As XDocument = XDocument.Parse(strFromBuiffer)
                Dim DocumentPropertiesElement As XElement = xDoc.Descendants("IntName").ElementAtOrDefault(0)
                If DocumentPropertiesElement Is Nothing Then Return String.Empty
                Return DocumentPropertiesElement.Value.ToString()
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Only one collection is handled per call. A non-empty NewSymbols set means ModifiedObjects is
    ''' left for a later call.
    ''' </summary>
    Private Sub MirrorSchematics()
        If (NewSymbols.Count > 0) Then
            MirrorSelectesSymbols(NewSymbols, False)
        ElseIf (ModifiedObjects.Count > 0) Then
            MirrorSelectesSymbols(ModifiedObjects, True)
        End If

        ' The screen is updated and regenerated after the transaction has committed, so the
        ' flipped text and any swapped block definitions become visible.
        Application.DocumentManager.MdiActiveDocument.Editor.UpdateScreen()
        Application.DocumentManager.MdiActiveDocument.Editor.Regen()
    End Sub

    ''' <summary>
    ''' Processes the whole batch in one transaction, which commits only after the loop ends. Each
    ''' entity's errors are caught inside the loop, so one failing entity does not roll back the
    ''' others. lstProcessedSybm records every top-level id and every child id it touches, so an id
    ''' never gets mirrored twice, whether it comes in as a top-level item or as a child of a
    ''' sub-system block.
    ''' </summary>
    Private Sub MirrorSelectesSymbols(ByVal oCollecion As ObjectIdCollection, ByVal IsErased As Boolean)

        Dim lstProcessedSybm As New ObjectIdCollection

        Dim oSymbolProperty As New HyDrawCAD_InsertSymbol.SymbolProperty(ActiveDWGDocument)
        Dim ConProps As New ConnectionProperties(ActiveDWGDocument)

        Dim acTrans As Transaction

        acTrans = ActiveDWGDocument.TransactionManager.StartTransaction
        ' MIRRTEXT is read once and passed down to every MirrorSingleSymbol call. The value is
        ' converted to Boolean, so 0 becomes False and any other value becomes True.
        Dim bMirTxt As Boolean = Application.GetSystemVariable("MIRRTEXT")

        Try
            For Each oID As ObjectId In oCollecion
                If Not oID.IsErased Then
                    Try
                        Dim oEntity As Entity = acTrans.GetObject(oID, OpenMode.ForRead)

                        ' Adding the id before processing means that if the same id appears again
                        ' later in the collection, or as a child, it is skipped.
                        If Not lstProcessedSybm.Contains(oID) Then
                            lstProcessedSybm.Add(oEntity.ObjectId)

                            ' For a sub-system, the reference itself is not mirrored as a whole.
                            ' Instead, each entity inside its block definition is handled
                            ' separately below.
                            If oSymbolProperty.IsValidSubSystem(oEntity) Then
                                'update Mirror of Text with Envelope
                                Dim oBlockRefrence As BlockReference = oEntity
                                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(oBlockRefrence.BlockTableRecord, OpenMode.ForRead)
                                ' When the definition reports any references, it is copied through
                                ' Wblock/Insert into a new definition, and this reference is
                                ' repointed to the copy. The child edits below then change only
                                ' the copy and not the original definition.
                                If (acBlkTblRec.GetBlockReferenceIds(True, False).Count > 0) Then
                                    Dim DBD = ActiveDWGDocument.Database.Wblock(acBlkTblRec.ObjectId)
                                    Dim RotatedBlockId = ActiveDWGDocument.Database.Insert("", DBD, True)
                                    oBlockRefrence.UpgradeOpen()
                                    oBlockRefrence.BlockTableRecord = RotatedBlockId
                                    acBlkTblRec = acTrans.GetObject(RotatedBlockId, OpenMode.ForWrite)
                                    ' A new GUID name keeps the copied definition from colliding
                                    ' with any existing block name.
                                    acBlkTblRec.Name = Guid.NewGuid().ToString()
                                    ' Insert was told to preserve the source database, so the
                                    ' temporary database from Wblock must be disposed here.
                                    DBD.Dispose()
                                End If
                                ' bVertical starts as False. It is passed to GetFlipAxis together
                                ' with the reference's rotation, and its value after the call
                                ' decides the mirror axis for MText children below.
                                Dim bVertical As Boolean
                                GetFlipAxis(oBlockRefrence.Rotation, bVertical, oBlockRefrence)


                                For Each oChildId In acBlkTblRec
                                    ' Children are opened for read, like top-level entities;
                                    ' each step upgrades them where it modifies them in place.
                                    Dim oChildEntity = acTrans.GetObject(oChildId, OpenMode.ForRead)
                                    If Not lstProcessedSybm.Contains(oChildEntity.ObjectId) Then
                                        lstProcessedSybm.Add(oChildEntity.ObjectId)

                                        If TypeOf oChildEntity Is BlockReference Then
                                            Dim oChildBlkRef As BlockReference = oChildEntity
                                            ' Nested references are mirrored with the sub-system
                                            ' flag True and the parent's rotation, not their own.
                                            ' Their netlist XData is cleared, and port symbols get
                                            ' their envelope side worked out again.
                                            MirrorSingleSymbol(oChildBlkRef, acTrans, bMirTxt, True, oBlockRefrence.Rotation, IsErased, oSymbolProperty, ConProps, oCollecion)
                                            RemoveNetListInfo(oChildEntity)
                                            If oSymbolProperty.IsPortSymbol(oChildEntity) Then
                                                UpdatePortEnvelopeData(oChildEntity)
                                            End If
                                        ElseIf TypeOf oChildEntity Is Polyline Then

                                            MirrorSingleSymbol(oChildEntity, acTrans, bMirTxt, True, oBlockRefrence.Rotation, IsErased, oSymbolProperty, ConProps, oCollecion)
                                            ' Polylines are always mirrored, but only HyDraw
                                            ' connectors have their netlist data removed.
                                            If oSymbolProperty.IsHyDrawConnector(oChildEntity) Then RemoveNetListInfo(oChildEntity)

                                        ElseIf TypeOf oChildEntity Is MText Then
                                            Dim oMtext As MText = oChildEntity

                                            ' MText is mirrored about a line through the centre of
                                            ' its own extents, so it flips in place without
                                            ' moving. For example, extents (0,0)-(10,4) with
                                            ' bVertical True give the axis (0,2)-(10,2), which
                                            ' flips the text top to bottom. With bVertical False
                                            ' the axis is (5,0)-(5,4), which flips it left to
                                            ' right.
                                            Dim MtextExt = oMtext.GeometricExtents
                                            Dim MtextExtMAX As Point3d = MtextExt.MaxPoint
                                            Dim MtextExtMin As Point3d = MtextExt.MinPoint

                                            Dim StartPoint As Point3d
                                            Dim EndPoint As Point3d
                                            If bVertical Then
                                                StartPoint = New Point3d(MtextExtMin.X, MtextExtMin.Y + (MtextExtMAX.Y - MtextExtMin.Y) / 2, 0)
                                                EndPoint = New Point3d(MtextExtMAX.X, StartPoint.Y, 0)
                                            Else
                                                StartPoint = New Point3d(MtextExtMin.X + (MtextExtMAX.X - MtextExtMin.X) / 2, MtextExtMin.Y, 0)
                                                EndPoint = New Point3d(StartPoint.X, MtextExtMAX.Y, 0)
                                            End If

                                            Dim oLineCommonEdge = New Line3d(StartPoint, EndPoint)
                                            ' Mirroring about a centre line maps the bounding box
                                            ' onto itself, so the text stays over the same area of
                                            ' the block. Z is forced to 0, which assumes the text
                                            ' lies in the XY plane.
                                            Dim oMatrix3d = Matrix3d.Mirroring(oLineCommonEdge)
                                            oMtext.UpgradeOpen()
                                            oMtext.TransformBy(oMatrix3d)
                                        End If

                                    End If
                                Next
                                acBlkTblRec.Dispose()
                            Else
                                ' For entities that are not sub-systems, only block references and
                                ' polylines are handled. Every other entity type is recorded as
                                ' processed and left untouched.
                                If TypeOf oEntity Is BlockReference Then
                                    Dim oBlockRefrence As BlockReference = oEntity
                                    'update Mirror of Text with Envelope
                                    '**********************************************************
                                    MirrorSingleSymbol(oBlockRefrence, acTrans, bMirTxt, False, oBlockRefrence.Rotation, IsErased, oSymbolProperty, ConProps, oCollecion)
                                    RemoveNetListInfo(oEntity)
                                    If oSymbolProperty.IsPortSymbol(oEntity) Then
                                        UpdatePortEnvelopeData(oEntity)
                                    End If
                                ElseIf TypeOf oEntity Is Polyline Then
                                    ' Polylines are mirrored with rotation 0 because they carry no
                                    ' block rotation.
                                    MirrorSingleSymbol(oEntity, acTrans, bMirTxt, False, 0, IsErased, oSymbolProperty, ConProps, oCollecion)
                                    ' Connection or envelope display text is updated after
                                    ' mirroring and before the netlist data is removed, with the
                                    ' whole batch passed in so that only texts in the same batch
                                    ' are handled.
                                    UpdateTextOfConnection(acTrans, oEntity, oCollecion, oSymbolProperty, ConProps)
                                    If oSymbolProperty.IsHyDrawConnector(oEntity) Then RemoveNetListInfo(oEntity)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                End If

            Next
            ' Per-entity exceptions are swallowed inside the loop, so this commit is skipped only
            ' when something outside the inner Try fails.
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' Reads the port's existing EnvelopeData, tests the port against every envelope in the
    ''' drawing, and writes the result back to the port. When an envelope intersects the port, a
    ''' fresh buffer is built with that envelope's handle and side code. Because the buffer is
    ''' replaced on each hit, the last intersecting envelope wins. bSharePort defaults to True when
    ''' the port has no stored flag.
    ''' </summary>
    Private Sub UpdatePortEnvelopeData(ByVal oPortBlockRef As BlockReference)
        Dim PortID As String = String.Empty
        Dim Position As Integer = 0
        Dim bSharePort As Boolean = True

        Dim acTrans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction
        Try
            Dim oXData As ResultBuffer
            oXData = oPortBlockRef.GetXDataForApplication("EnvelopeData")
            '1000 = Envelope ID
            '1040 = Position
            '1041 = ShareLine
            If oXData IsNot Nothing Then
                ' The type codes read here match the ones written below: 1000 for
                ' ExtendedDataAsciiString, 1040 for ExtendedDataReal and 1041 for
                ' ExtendedDataDist.
                For Each oTypedValue As TypedValue In oXData
                    If oTypedValue.TypeCode = 1041 Then
                        bSharePort = oTypedValue.Value
                    ElseIf oTypedValue.TypeCode = 1040 Then
                        Position = oTypedValue.Value
                    ElseIf oTypedValue.TypeCode = 1000 Then
                        PortID = oTypedValue.Value
                    End If
                Next
            End If

            Dim oEnvelopes = SelectAllHyDrawEnvelopes(ActiveDWGDocument)
            For Each id As ObjectId In oEnvelopes
                Dim oEnvelopeLine As Polyline = acTrans.GetObject(id, OpenMode.ForRead)
                Dim bShareLine As Boolean = True
                Dim intPosion As Integer = 0

                ' Position is passed ByRef and is overwritten with the side code only when the
                ' port touches this envelope.
                If CheckPortEnvelopeIntersection(oEnvelopeLine, oPortBlockRef, Position) Then
                    oXData = New ResultBuffer
                    oXData.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "EnvelopeData"))
                    ' Handle.Value is a Long, so the envelope is stored as a decimal string; for
                    ' example, handle 2A becomes "42". UpdateTextOfConnection stores envelope
                    ' handles in the same form.
                    oXData.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, oEnvelopeLine.ObjectId.Handle.Value.ToString()))
                    oXData.Add(New TypedValue(DxfCode.ExtendedDataReal, Position))
                    oXData.Add(New TypedValue(DxfCode.ExtendedDataDist, bSharePort))
                End If
            Next

            ' The application name is taken from the first value in the buffer, which is always
            ' "EnvelopeData" here. If no envelope matched, oXData is still the buffer read at the
            ' start. When the port had no EnvelopeData either, this line throws and the
            ' transaction aborts, leaving the port unchanged.
            Dim RegAppTab As RegAppTable = ActiveDWGDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
            If RegAppTab.Has(oXData.AsArray()(0).Value) = False Then
                Dim RegAppTabRec As New RegAppTableRecord
                RegAppTabRec.Name = oXData.AsArray()(0).Value
                RegAppTab.Add(RegAppTabRec)
                acTrans.AddNewlyCreatedDBObject(RegAppTabRec, True)
            End If

            oPortBlockRef.UpgradeOpen()
            oPortBlockRef.XData = oXData
            oPortBlockRef.DowngradeOpen()

            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Envelopes are found as any entity in the drawing that carries XData registered as
    ''' "VESTHyDrawEnv", using a SelectAll filter on the application name. The method returns an
    ''' empty collection when nothing matches or when the selection or the transaction throws.
    ''' </summary>
    Private Function SelectAllHyDrawEnvelopes(ByVal acDoc As Document) As ObjectIdCollection
        Dim objColltion As New ObjectIdCollection
        Using objtrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim oIDs As ObjectId()
                Dim typVal(0) As TypedValue
                typVal.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawEnv"), 0)

                Dim selFilter As SelectionFilter = New SelectionFilter(typVal)
                Dim acSSPrompt As PromptSelectionResult
                acSSPrompt = acDoc.Editor.SelectAll(selFilter)

                Dim acSSet As SelectionSet = acSSPrompt.Value

                ' A filtered SelectAll with no matches returns a status other than OK, so the
                ' empty collection is returned.
                If acSSPrompt.Status = PromptStatus.OK Then
                    acSSet = acSSPrompt.Value
                    If acSSet IsNot Nothing Then
                        oIDs = acSSet.GetObjectIds

                        For Each oID In oIDs
                            Dim oEntity As DBObject = objtrans.GetObject(oID, OpenMode.ForRead)
                            objColltion.Add(oEntity.ObjectId)
                            oEntity.Dispose()
                        Next
                    End If
                End If

                objtrans.Commit()

            Catch ex As Exception
                objtrans.Abort()
            End Try
        End Using

        Return objColltion
    End Function

    ''' <summary>
    ''' Assumes the envelope is an axis-aligned rectangle with vertices 0 to 3. An edge counts as
    ''' horizontal when its Y values differ by no more than 0.1, and as vertical when its X values
    ''' do; for example, (0,5) to (10,5.05) is horizontal. Anything that does not give two of each
    ''' makes the indexing below throw. Side codes are TOP 0, BOTTOM 1, LEFT 2 and RIGHT 4. oPosion
    ''' is left unchanged when no side touches the port circle.
    ''' </summary>
    Private Function CheckPortEnvelopeIntersection(ByVal EnvelopeLine As Polyline, ByVal oPortBlockRef As BlockReference, ByRef oPosion As Integer) As Boolean
        Dim bResult As Boolean = False

        Dim acLine(3) As Line
        acLine(0) = New Line(EnvelopeLine.GetPoint3dAt(0), EnvelopeLine.GetPoint3dAt(1))
        acLine(1) = New Line(EnvelopeLine.GetPoint3dAt(1), EnvelopeLine.GetPoint3dAt(2))
        acLine(2) = New Line(EnvelopeLine.GetPoint3dAt(2), EnvelopeLine.GetPoint3dAt(3))
        acLine(3) = New Line(EnvelopeLine.GetPoint3dAt(3), EnvelopeLine.GetPoint3dAt(0))

        Dim acIntPoints As Point3dCollection
        Dim intptr3 As IntPtr = CType(0, IntPtr)
        Dim intptr4 As IntPtr = CType(0, IntPtr)
        Dim oPortId As ObjectId = oPortBlockRef.ObjectId
        Dim oPortCircle As Entity = GetPortCircleEntity(oPortBlockRef)
        Dim oHorizontalLineCol As New List(Of Line)
        Dim oVerticalLineCol As New List(Of Line)
        Dim dicLinePosion As Dictionary(Of String, Line)

        For i As Integer = 0 To 3
            If (Math.Abs(acLine(i).StartPoint.Y - acLine(i).EndPoint.Y) <= 0.1) Then
                oHorizontalLineCol.Add(acLine(i))
            ElseIf (Math.Abs(acLine(i).StartPoint.X - acLine(i).EndPoint.X) <= 0.1) Then
                oVerticalLineCol.Add(acLine(i))
            End If
        Next

        acIntPoints = New Point3dCollection

        dicLinePosion = New Dictionary(Of String, Line)
        ' Because each edge is level within 0.1, comparing the start point of one edge with the
        ' end point of the other is enough to tell which one is higher.
        If (oHorizontalLineCol(0).StartPoint.Y > oHorizontalLineCol(1).EndPoint.Y) Then
            dicLinePosion.Add("TOP", oHorizontalLineCol(0))
            dicLinePosion.Add("BOTTOM", oHorizontalLineCol(1))
        Else
            dicLinePosion.Add("TOP", oHorizontalLineCol(1))
            dicLinePosion.Add("BOTTOM", oHorizontalLineCol(0))
        End If

        If (oVerticalLineCol(0).StartPoint.X > oVerticalLineCol(1).EndPoint.X) Then
            dicLinePosion.Add("RIGHT", oVerticalLineCol(0))
            dicLinePosion.Add("LEFT", oVerticalLineCol(1))
        Else
            dicLinePosion.Add("RIGHT", oVerticalLineCol(1))
            dicLinePosion.Add("LEFT", oVerticalLineCol(0))
        End If

        ' Sides are added in the order TOP, BOTTOM, RIGHT, LEFT, and the loop stops at the first
        ' side whose intersection finds any point. A port circle that touches a corner is
        ' therefore reported as TOP or BOTTOM.
        For Each elem As KeyValuePair(Of String, Line) In dicLinePosion
            If oPortCircle Is Nothing Then Exit For
            ' All sides share one point collection. A side that finds nothing adds nothing, so a
            ' non-zero count always belongs to the side just tested.
            elem.Value.IntersectWith(oPortCircle, Intersect.OnBothOperands, acIntPoints, intptr3, intptr4)
            If (acIntPoints.Count > 0) Then
                If elem.Key = "TOP" Then
                    oPosion = 0
                    bResult = True
                    Exit For
                ElseIf elem.Key = "BOTTOM" Then
                    oPosion = 1
                    bResult = True
                    Exit For
                ElseIf elem.Key = "LEFT" Then
                    oPosion = 2
                    bResult = True
                    Exit For
                ElseIf elem.Key = "RIGHT" Then
                    oPosion = 4
                    bResult = True
                    Exit For
                End If
            End If
        Next

        ' The circle was added to model space only so it could be intersected, and it is erased
        ' again once the side is known.
        If oPortCircle IsNot Nothing Then oPortCircle.Erase()
        For Each oEdge As Line In acLine
            oEdge.Dispose()
        Next

        Return bResult
    End Function

    ''' <summary>
    ''' Copies the port definition's Circle into model space and moves it to world position with the
    ''' reference's BlockTransform, so it can be intersected with envelope edges in world
    ''' coordinates. The copy is committed in its own transaction, and the caller must erase it. If
    ''' the definition has several circles, only the first is copied and returned. If it has none,
    ''' Nothing is returned.
    ''' </summary>
    Private Function GetPortCircleEntity(ByVal ExternalPort As BlockReference) As Entity
        Dim oCircleEntity As Entity = Nothing
        Dim acTrans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction
        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(ActiveDWGDocument.Database.BlockTableId, OpenMode.ForWrite)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim acBlkTblRecPort As BlockTableRecord = acTrans.GetObject(ExternalPort.BlockTableRecord, OpenMode.ForRead)

            For Each objId As ObjectId In acBlkTblRecPort
                Dim oObj As Entity = acTrans.GetObject(objId, OpenMode.ForRead)

                If TypeOf oObj Is Circle Then
                    oCircleEntity = oObj.Clone()
                    oCircleEntity.TransformBy(ExternalPort.BlockTransform)
                    Dim oId As ObjectId = acBlkTblRec.AppendEntity(oCircleEntity)
                    acTrans.AddNewlyCreatedDBObject(oCircleEntity, True)
                    Exit For
                End If
            Next

            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

        Return oCircleEntity
    End Function

    ''' <summary>
    ''' Assigning a buffer that holds only the application name removes this application's XData and
    ''' keeps any other applications' data. The entity must already be open, and nothing changes
    ''' when it has no "HyDrawNetInfo" data. Errors are swallowed.
    ''' </summary>
    Private Sub RemoveNetListInfo(ByVal oEntity As Entity)
        Const strAppName As String = "HyDrawNetInfo"
        Try
            Dim xD As ResultBuffer = oEntity.GetXDataForApplication(strAppName)
            If xD IsNot Nothing Then
                oEntity.UpgradeOpen()
                oEntity.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, strAppName))
                oEntity.DowngradeOpen()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' For an envelope, each display text whose handle is stored on the envelope is handled, but
    ''' only when that text is also in the current batch. Its envelope XData is rewritten with the
    ''' envelope's decimal handle, and its handle is registered again under the envelope's internal
    ''' name. Any other polyline goes to CopyConDisplayText and then DeleteCopiedDisplayTextConLine,
    ''' in that order.
    ''' </summary>
    Private Sub UpdateTextOfConnection(ByVal acTrans As Transaction, ByVal oConn As Polyline, ByVal oColl As ObjectIdCollection, ByVal oSymbolProperty As SymbolProperty, ByVal oConProp As ConnectionProperties)

        If oSymbolProperty.IsEnvelope(oConn) Then
            Dim oCol = oSymbolProperty.GetEnvDisplayTextHandles(oConn)
            For Each strHandle As String In oCol
                Dim oId As ObjectId = GetObjectIDFromHandle(strHandle)

                ' Texts outside the batch are skipped, so display text that was not mirrored
                ' together with its envelope is left as it is.
                If oColl.Contains(oId) Then
                    If Not oId.IsNull And Not oId.IsErased Then
                        Dim oText As DBText = acTrans.GetObject(oId, OpenMode.ForWrite)
                        ' The envelope handle is passed as a decimal string, the same form
                        ' UpdatePortEnvelopeData stores for ports.
                        oSymbolProperty.AddEnvXdataToDisplayText(ActiveDWGDocument, acTrans, oText, oConn.Handle.Value.ToString())

                        Dim DisplayTextInternalName As String = GetInternalNameofText(oConn)
                        oSymbolProperty.AddEnvelopeDisplayTextHandle(oConn, DisplayTextInternalName, strHandle)
                        oText.Dispose()
                    End If
                End If
            Next
        Else
            CopyConDisplayText(oConn, acTrans)
            DeleteCopiedDisplayTextConLine(acTrans, oColl)
        End If
    End Sub

End Class
