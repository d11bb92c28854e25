Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_InsertSymbol

''' <summary>
''' Data on the symbols that the members below keep: a stack member's StackData xdata (the
''' members' handles as decimal text in 1000 groups, the stack option in a 1070 group); a
''' terminator's HyDrawTerminator xdata (the decimal handles of the sub-system and of its port
''' that the terminator closes); a design-note icon's HyDrawDesignNotes xdata and its entity's
''' DesignNoteIconToEntity xdata (the icon's decimal handle); a port's EnvelopeData xdata (the
''' envelope's decimal handle, the side of the envelope it lies on, a flag); balloons'
''' HyDrawBalloon xdata (the symbol's decimal handle first).
''' </summary>
Partial Public Class CCommand

    Private Const StackAppName As String = "StackData"
    Private Const TerminatorAppName As String = "HyDrawTerminator"
    Private Const DesignNoteAppName As String = "HyDrawDesignNotes"
    Private Const IconLinkAppName As String = "DesignNoteIconToEntity"
    Private Const EnvelopeDataAppName As String = "EnvelopeData"
    Private Const BalloonAppName As String = "HyDrawBalloon"
    Private Const PointerAppName As String = "HyDrawInsertionPointer"
    Private Const EditScaleKey As String = "HyDrawSymbolRefScaleForEdit"

#Region "Rotation and moves"

    ''' <summary>
    ''' Turns the symbol (open in the transaction) by the angle in degrees round the middle of its
    ''' extents, so that it stays where it is.
    ''' </summary>
    Public Shared Sub RotateSymbol(ByVal acTrans As Transaction, ByVal oSymbol As BlockReference, ByVal Angle As Double)
        If Angle = 0 Then Exit Sub
        Dim oExtents As Extents3d = oSymbol.GeometricExtents
        Dim oCentre As New Point3d((oExtents.MinPoint.X + oExtents.MaxPoint.X) / 2, (oExtents.MinPoint.Y + oExtents.MaxPoint.Y) / 2, 0)
        If Not oSymbol.IsWriteEnabled Then oSymbol.UpgradeOpen()
        oSymbol.TransformBy(Matrix3d.Rotation(Angle * Math.PI / 180, Vector3d.ZAxis, oCentre))
    End Sub

    ''' <summary>
    ''' Moves a symbol by the matrix, with its balloons and its design note's icon.
    ''' </summary>
    Public Shared Sub MoveSelectedSymbolPart(ByVal SymbolID As ObjectId, ByVal Displacement As Matrix3d, ByVal acTrans As Transaction)
        If SymbolID.IsNull OrElse SymbolID.IsErased Then Exit Sub
        Dim oSymbol As Entity = acTrans.GetObject(SymbolID, OpenMode.ForWrite)
        oSymbol.TransformBy(Displacement)
        Dim sHandle As String = oSymbol.Handle.Value.ToString()
        Dim oIcons As List(Of String) = XDataTexts(oSymbol, IconLinkAppName)
        For Each oID As ObjectId In CType(acTrans.GetObject(oSymbol.OwnerId, OpenMode.ForRead), BlockTableRecord)
            If oID.IsErased OrElse oID = SymbolID Then Continue For
            Dim oEntity As Entity = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), Entity)
            If oEntity Is Nothing Then Continue For
            Dim oBalloon As List(Of String) = XDataTexts(oEntity, BalloonAppName)
            If (oBalloon.Count > 0 AndAlso oBalloon(0) = sHandle) OrElse oIcons.Contains(oEntity.Handle.Value.ToString()) Then
                oEntity.UpgradeOpen()
                oEntity.TransformBy(Displacement)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Moves the other members of the symbol's stack (its StackData) by the matrix, as the
    ''' symbol was moved.
    ''' </summary>
    Public Shared Sub GripMoveStackedSymbol(ByVal acTrans As Transaction, ByVal oSymbol As BlockReference, ByVal Displacement As Matrix3d)
        For Each sHandle As String In XDataTexts(oSymbol, StackAppName)
            Dim oMemberID As ObjectId = IdOfHandle(oSymbol.ObjectId.Database, sHandle)
            If oMemberID.IsNull OrElse oMemberID = oSymbol.ObjectId Then Continue For
            MoveSelectedSymbolPart(oMemberID, Displacement, acTrans)
        Next
    End Sub

    ''' <summary>
    ''' Takes the entity out of its stack: removes its StackData.
    ''' </summary>
    Public Shared Sub DeleteStackXData(ByVal oEntity As Entity)
        If oEntity.GetXDataForApplication(StackAppName) Is Nothing Then Exit Sub
        If Not oEntity.IsWriteEnabled Then oEntity.UpgradeOpen()
        oEntity.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, StackAppName))
    End Sub

#End Region
#Region "Terminators"

    ''' <summary>
    ''' Links the terminator (open for write) to the sub-system and the sub-system's port it
    ''' closes (decimal handles).
    ''' </summary>
    Public Sub AddXdataToTerminator(ByVal acTrans As Transaction, ByVal oTerminator As BlockReference, ByVal SubSystemHandle As String, ByVal PortHandle As String)
        RegisterApp(acTrans, oTerminator.ObjectId.Database, TerminatorAppName)
        If Not oTerminator.IsWriteEnabled Then oTerminator.UpgradeOpen()
        oTerminator.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, TerminatorAppName),
                                             New TypedValue(DxfCode.ExtendedDataAsciiString, SubSystemHandle),
                                             New TypedValue(DxfCode.ExtendedDataAsciiString, PortHandle))
    End Sub

    ''' <summary>
    ''' Moves by the matrix the terminators linked to the symbol (of that handle), except those
    ''' that the command moved itself (in ModifiedSymbols).
    ''' </summary>
    Public Shared Sub RelocateSymbolTerminators(ByVal oDocument As Document, ByVal acTrans As Transaction, ByVal SymbolHandle As Handle, ByVal Displacement As Matrix3d, ByVal ModifiedSymbols As ObjectIdCollection)
        Dim sHandle As String = SymbolHandle.Value.ToString()
        For Each oID As ObjectId In ModelSpace(acTrans, oDocument.Database)
            If oID.IsErased OrElse (ModifiedSymbols IsNot Nothing AndAlso ModifiedSymbols.Contains(oID)) Then Continue For
            Dim oEntity As Entity = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), Entity)
            If oEntity Is Nothing Then Continue For
            Dim oLink As List(Of String) = XDataTexts(oEntity, TerminatorAppName)
            If oLink.Count > 0 AndAlso oLink(0) = sHandle Then
                oEntity.UpgradeOpen()
                oEntity.TransformBy(Displacement)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Erases the terminators whose sub-system is gone (erased or not in the drawing).
    ''' Terminators linked to nothing stay.
    ''' </summary>
    Public Shared Sub DeleteAllUnUsedTerminators(ByVal oDocument As Document, ByVal acTrans As Transaction)
        For Each oID As ObjectId In ModelSpace(acTrans, oDocument.Database)
            If oID.IsErased Then Continue For
            Dim oEntity As Entity = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), Entity)
            If oEntity Is Nothing Then Continue For
            Dim oLink As List(Of String) = XDataTexts(oEntity, TerminatorAppName)
            If oLink.Count > 0 AndAlso IdOfHandle(oDocument.Database, oLink(0)).IsNull Then
                oEntity.UpgradeOpen()
                oEntity.Erase()
            End If
        Next
    End Sub

#End Region
#Region "Design notes"

    ''' <summary>
    ''' Erases the design-note icons (HyDrawDesignNotes xdata and no DesignNoteIconToEntity) that no
    ''' entity of the drawing links to any more.
    ''' </summary>
    Public Shared Sub DeleteAllUnUsedDesignNotes(ByVal oDocument As Document, ByVal acTrans As Transaction)
        Dim oLinked As New HashSet(Of String)
        Dim oIcons As New List(Of Entity)
        For Each oID As ObjectId In ModelSpace(acTrans, oDocument.Database)
            If oID.IsErased Then Continue For
            Dim oEntity As Entity = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), Entity)
            If oEntity Is Nothing Then Continue For
            If oEntity.GetXDataForApplication(IconLinkAppName) IsNot Nothing Then
                oLinked.UnionWith(XDataTexts(oEntity, IconLinkAppName))
            ElseIf oEntity.GetXDataForApplication(DesignNoteAppName) IsNot Nothing Then
                oIcons.Add(oEntity)
            End If
        Next
        For Each oIcon As Entity In oIcons
            If oLinked.Contains(oIcon.Handle.Value.ToString()) Then Continue For
            oIcon.UpgradeOpen()
            oIcon.Erase()
        Next
    End Sub

#End Region
#Region "Envelopes"

    ''' <summary>
    ''' The side of the envelope the port lies on, as the port's EnvelopeData keeps it: 0 left,
    ''' 1 right, 2 top, 4 bottom (the side of the envelope's outline nearest the port's insertion
    ''' point, against the middle of the envelope).
    ''' </summary>
    Public Shared Function PortPositionOnEnvelope(ByVal EnvelopeID As ObjectId, ByVal oPort As BlockReference) As Integer
        Using acTrans As Transaction = EnvelopeID.Database.TransactionManager.StartTransaction()
            Dim oEnvelope As Polyline = acTrans.GetObject(EnvelopeID, OpenMode.ForRead)
            Dim oExtents As Extents3d = oEnvelope.GeometricExtents
            acTrans.Commit()
            Dim p As Point3d = oPort.Position
            Dim n As Integer = oEnvelope.NumberOfVertices
            Dim dBest As Double = Double.MaxValue, iSide As Integer = 0
            For i As Integer = 0 To n - 1
                Dim a As Point3d = oEnvelope.GetPoint3dAt(i), b As Point3d = oEnvelope.GetPoint3dAt((i + 1) Mod n)
                Dim dDistance As Double = DistanceToSegment(p, a, b)
                If dDistance >= dBest Then Continue For
                dBest = dDistance
                If Math.Abs(b.X - a.X) >= Math.Abs(b.Y - a.Y) Then
                    iSide = If((a.Y + b.Y) / 2 >= (oExtents.MinPoint.Y + oExtents.MaxPoint.Y) / 2, 2, 4)
                Else
                    iSide = If((a.X + b.X) / 2 <= (oExtents.MinPoint.X + oExtents.MaxPoint.X) / 2, 0, 1)
                End If
            Next
            Return iSide
        End Using
    End Function

    Private Shared Function DistanceToSegment(ByVal p As Point3d, ByVal a As Point3d, ByVal b As Point3d) As Double
        Dim dLength2 As Double = (b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2
        Dim t As Double = If(dLength2 = 0, 0, Math.Max(0, Math.Min(1, ((p.X - a.X) * (b.X - a.X) + (p.Y - a.Y) * (b.Y - a.Y)) / dLength2)))
        Return Math.Sqrt((p.X - a.X - t * (b.X - a.X)) ^ 2 + (p.Y - a.Y - t * (b.Y - a.Y)) ^ 2)
    End Function

    ''' <summary>
    ''' Brings the envelope's ports (the port symbols whose EnvelopeData names it) in step with
    ''' it: a port that still touches its outline gets the side it now lies on; a port that no
    ''' longer does (or whose envelope is gone) loses its EnvelopeData.
    ''' </summary>
    Public Shared Sub RegenerateEnvelope(ByVal EnvelopeID As ObjectId)
        If EnvelopeID.IsNull Then Exit Sub
        Dim oDatabase As Database = EnvelopeID.Database
        Dim sHandle As String = EnvelopeID.Handle.Value.ToString()
        Using acTrans As Transaction = oDatabase.TransactionManager.StartTransaction()
            Dim oEnvelope As Polyline = If(EnvelopeID.IsErased, Nothing, TryCast(acTrans.GetObject(EnvelopeID, OpenMode.ForRead), Polyline))
            For Each oID As ObjectId In ModelSpace(acTrans, oDatabase)
                If oID.IsErased Then Continue For
                Dim oPort As BlockReference = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), BlockReference)
                If oPort Is Nothing Then Continue For
                Dim oData As ResultBuffer = oPort.GetXDataForApplication(EnvelopeDataAppName)
                If oData Is Nothing Then Continue For
                Dim aValues As TypedValue() = oData.AsArray()
                If aValues.Length < 2 OrElse CStr(aValues(1).Value) <> sHandle Then Continue For
                oPort.UpgradeOpen()
                If oEnvelope IsNot Nothing AndAlso Touches(oPort, oEnvelope) Then
                    aValues(2) = New TypedValue(DxfCode.ExtendedDataReal, CDbl(PortPositionOnEnvelope(EnvelopeID, oPort)))
                    oPort.XData = New ResultBuffer(aValues)
                Else
                    oPort.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, EnvelopeDataAppName))
                End If
            Next
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' True when the port's outline meets the envelope's outline.
    ''' </summary>
    Private Shared Function Touches(ByVal oPort As BlockReference, ByVal oEnvelope As Polyline) As Boolean
        Dim oPoints As New Point3dCollection
        oPort.IntersectWith(oEnvelope, Intersect.OnBothOperands, oPoints, IntPtr.Zero, IntPtr.Zero)
        Return oPoints.Count > 0
    End Function

#End Region
#Region "Block editor"

    ''' <summary>
    ''' Keeps, for the document's block-editor session, the scale of the symbol being edited.
    ''' </summary>
    Public Shared Sub SetSymbolRefScaleForEdit(ByVal oDocument As Document, ByVal Scale As Double)
        oDocument.UserData(EditScaleKey) = Scale
    End Sub

    ''' <summary>
    ''' The scale kept by SetSymbolRefScaleForEdit (1 when none or not a positive number);
    ''' RemoveAfterRead forgets it (the session ends).
    ''' </summary>
    Public Shared Function GetSybmolRefScaleForEdit(ByVal oDocument As Document, ByVal RemoveAfterRead As Boolean) As Double
        Dim dScale As Double = 1
        If oDocument.UserData.ContainsKey(EditScaleKey) Then
            dScale = CDbl(oDocument.UserData(EditScaleKey))
            If RemoveAfterRead Then oDocument.UserData.Remove(EditScaleKey)
        End If
        If dScale <= 0 OrElse Double.IsNaN(dScale) Then dScale = 1
        Return dScale
    End Function

    ''' <summary>
    ''' Marks the insertion point (the origin) of the block being edited in the active document's
    ''' current space: a cross and a note, "Insertion Point" in the library editor, with the
    ''' library type (the sub-system library it belongs to) in the symbol editor. Marked
    ''' HyDrawInsertionPointer (with the library type); a marker already there is replaced.
    ''' </summary>
    Public Shared Sub InsertPointerAtInsertionPoint(ByVal IsLibraryEditor As Boolean, ByVal LibraryType As String)
        Dim oDocument As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        If oDocument Is Nothing Then Exit Sub
        Dim oDatabase As Database = oDocument.Database
        Using oDocument.LockDocument()
            Using acTrans As Transaction = oDatabase.TransactionManager.StartTransaction()
                Dim oSpace As BlockTableRecord = acTrans.GetObject(oDatabase.CurrentSpaceId, OpenMode.ForWrite)
                For Each oID As ObjectId In oSpace
                    If oID.IsErased Then Continue For
                    Dim oOld As DBObject = acTrans.GetObject(oID, OpenMode.ForRead)
                    If oOld.GetXDataForApplication(PointerAppName) IsNot Nothing Then
                        oOld.UpgradeOpen()
                        oOld.Erase()
                    End If
                Next
                RegisterApp(acTrans, oDatabase, PointerAppName)
                Dim dSize As Double = 0.5
                Dim sNote As String = "Insertion Point"
                If Not IsLibraryEditor AndAlso LibraryType <> String.Empty Then sNote &= " (" & LibraryType & ")"
                Dim oMarks As New List(Of Entity) From {
                    New Line(New Point3d(-dSize, 0, 0), New Point3d(dSize, 0, 0)),
                    New Line(New Point3d(0, -dSize, 0), New Point3d(0, dSize, 0)),
                    New DBText With {.TextString = sNote, .Position = New Point3d(dSize, dSize, 0), .Height = dSize / 2}}
                For Each oMark As Entity In oMarks
                    oSpace.AppendEntity(oMark)
                    acTrans.AddNewlyCreatedDBObject(oMark, True)
                    oMark.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, PointerAppName),
                                                   New TypedValue(DxfCode.ExtendedDataAsciiString, LibraryType))
                Next
                acTrans.Commit()
            End Using
        End Using
    End Sub

#End Region

End Class
