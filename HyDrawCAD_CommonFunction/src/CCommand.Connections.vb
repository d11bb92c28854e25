Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_Connections
Imports HyDrawCAD_InsertSymbol

Partial Public Class CCommand

    ''' <summary>
    ''' A port of a symbol: the PORT block reference, its name and where it lies in the drawing.
    ''' </summary>
    Friend Class SymbolPort
        Public ID As ObjectId
        Public Name As String
        Public At As Point3d
    End Class

    ''' <summary>
    ''' The ports of the symbol: itself when its block is PORT, else the PORT references of its
    ''' block, placed by the symbol.
    ''' </summary>
    Friend Shared Function GetPorts(ByVal acTrans As Transaction, ByVal oSymbol As BlockReference) As List(Of SymbolPort)
        Dim oPorts As New List(Of SymbolPort)
        If BlockName(acTrans, oSymbol).ToUpperInvariant() = "PORT" Then
            oPorts.Add(New SymbolPort With {.ID = oSymbol.ObjectId, .Name = PortName(acTrans, oSymbol), .At = oSymbol.Position})
            Return oPorts
        End If
        For Each oID As ObjectId In CType(acTrans.GetObject(oSymbol.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            If oID.IsErased Then Continue For
            Dim oPort As BlockReference = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), BlockReference)
            If oPort Is Nothing OrElse BlockName(acTrans, oPort).ToUpperInvariant() <> "PORT" Then Continue For
            oPorts.Add(New SymbolPort With {.ID = oID, .Name = PortName(acTrans, oPort), .At = oPort.Position.TransformBy(oSymbol.BlockTransform)})
        Next
        Return oPorts
    End Function

    ''' <summary>
    ''' The block's name (of a dynamic block, the name of its dynamic definition).
    ''' </summary>
    Private Shared Function BlockName(ByVal acTrans As Transaction, ByVal oBlock As BlockReference) As String
        If oBlock.IsDynamicBlock Then Return CType(acTrans.GetObject(oBlock.DynamicBlockTableRecord, OpenMode.ForRead), BlockTableRecord).Name
        Return oBlock.Name
    End Function

    Private Shared Function PortName(ByVal acTrans As Transaction, ByVal oPort As BlockReference) As String
        For Each oID As ObjectId In oPort.AttributeCollection
            Dim oAttribute As AttributeReference = acTrans.GetObject(oID, OpenMode.ForRead)
            If oAttribute.Tag.ToUpperInvariant() = "PORT_NAME" Then Return oAttribute.TextString
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' The connection lines of the drawing's model space.
    ''' </summary>
    Friend Shared Function GetConnectionLines(ByVal acTrans As Transaction, ByVal oDocument As Document) As List(Of Polyline)
        Dim oConnectionProperties As New ConnectionProperties(oDocument)
        Dim oLines As New List(Of Polyline)
        For Each oID As ObjectId In ModelSpace(acTrans, oDocument.Database)
            If oID.IsErased Then Continue For
            Dim oLine As Polyline = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), Polyline)
            If oLine IsNot Nothing AndAlso oLine.NumberOfVertices > 1 AndAlso oConnectionProperties.IsValidConnectionLine(oLine) Then oLines.Add(oLine)
        Next
        Return oLines
    End Function

    Private Shared Function Near(ByVal p As Point3d, ByVal q As Point3d) As Boolean
        Return Math.Abs(p.X - q.X) <= Tolerance AndAlso Math.Abs(p.Y - q.Y) <= Tolerance
    End Function

    ''' <summary>
    ''' Where the point lies on the line, as the distance along it from its start; -1 when it lies
    ''' on no segment or on one of the line's ends.
    ''' </summary>
    Private Shared Function DistanceAlong(ByVal oLine As Polyline, ByVal oPoint As Point3d) As Double
        If Near(oPoint, oLine.GetPoint3dAt(0)) OrElse Near(oPoint, oLine.GetPoint3dAt(oLine.NumberOfVertices - 1)) Then Return -1
        Dim dStart As Double = 0
        For i As Integer = 0 To oLine.NumberOfVertices - 2
            Dim a As Point3d = oLine.GetPoint3dAt(i), b As Point3d = oLine.GetPoint3dAt(i + 1)
            Dim dLength As Double = Math.Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
            If dLength > 0 Then
                Dim dAlong As Double = ((oPoint.X - a.X) * (b.X - a.X) + (oPoint.Y - a.Y) * (b.Y - a.Y)) / dLength
                Dim dAcross As Double = ((oPoint.Y - a.Y) * (b.X - a.X) - (oPoint.X - a.X) * (b.Y - a.Y)) / dLength
                If Math.Abs(dAcross) <= Tolerance AndAlso dAlong >= -Tolerance AndAlso dAlong <= dLength + Tolerance Then Return dStart + dAlong
            End If
            dStart += dLength
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The connection lines that end at a port of the symbol, each with the end and the port's
    ''' name as "StartPoint@NAME" or "EndPoint@NAME" (a line with both ends on the symbol is given
    ''' by its start).
    ''' </summary>
    Public Shared Function GetConnectedLines(ByVal oDocument As Document, ByVal SymbolID As ObjectId) As Dictionary(Of ObjectId, String)
        Dim oResult As New Dictionary(Of ObjectId, String)
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
            Dim oPorts As List(Of SymbolPort) = GetPorts(acTrans, acTrans.GetObject(SymbolID, OpenMode.ForRead))
            For Each oLine As Polyline In GetConnectionLines(acTrans, oDocument)
                Dim oStart As SymbolPort = oPorts.FirstOrDefault(Function(p) Near(p.At, oLine.GetPoint3dAt(0)))
                Dim oEnd As SymbolPort = oPorts.FirstOrDefault(Function(p) Near(p.At, oLine.GetPoint3dAt(oLine.NumberOfVertices - 1)))
                If oStart IsNot Nothing Then
                    oResult.Add(oLine.ObjectId, "StartPoint@" & oStart.Name)
                ElseIf oEnd IsNot Nothing Then
                    oResult.Add(oLine.ObjectId, "EndPoint@" & oEnd.Name)
                End If
            Next
            acTrans.Commit()
        End Using
        Return oResult
    End Function

    ''' <summary>
    ''' Makes every slanted segment of the line (open for write) two segments at a right angle.
    ''' The corner keeps the direction of the segment that follows (or, for the last one, of the
    ''' segment before), so that the line leaves and meets its ports as it did.
    ''' </summary>
    Public Shared Sub ChangeToRightAngleConnections(ByVal oDocument As Document, ByVal oPolyline As Polyline)
        If Not oPolyline.IsWriteEnabled Then oPolyline.UpgradeOpen()
        Dim i As Integer = 0
        While i < oPolyline.NumberOfVertices - 1
            Dim a As Point2d = oPolyline.GetPoint2dAt(i), b As Point2d = oPolyline.GetPoint2dAt(i + 1)
            If Math.Abs(a.X - b.X) > Tolerance AndAlso Math.Abs(a.Y - b.Y) > Tolerance Then
                ' Horizontal first (corner below or above b) unless the neighbour says otherwise.
                Dim oCorner As New Point2d(b.X, a.Y)
                If i + 2 < oPolyline.NumberOfVertices Then
                    Dim c As Point2d = oPolyline.GetPoint2dAt(i + 2)
                    If Math.Abs(b.X - c.X) <= Tolerance Then oCorner = New Point2d(a.X, b.Y)
                ElseIf i > 0 Then
                    Dim p As Point2d = oPolyline.GetPoint2dAt(i - 1)
                    If Math.Abs(p.Y - a.Y) <= Tolerance Then oCorner = New Point2d(a.X, b.Y)
                End If
                oPolyline.AddVertexAt(i + 1, oCorner, 0, 0, 0)
            End If
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' Looks at the symbol's ports: a port where a connection line ends is connected; a port that
    ''' is not, but lies on a connection line between its ends, is a free port on that line. Gives
    ''' those lines and ports (the port references) and says whether any port is connected.
    ''' </summary>
    Public Shared Function IsSymbolPortConnected(ByVal SymbolID As ObjectId, ByRef ConnectionLines As ObjectId(), ByRef FreeCollinearPorts As ObjectIdCollection) As Boolean
        Dim oDocument As Document = DocumentOf(SymbolID)
        Dim bConnected As Boolean = False
        Dim oLinesFound As New List(Of ObjectId)
        FreeCollinearPorts = New ObjectIdCollection
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
            Dim oLines As List(Of Polyline) = GetConnectionLines(acTrans, oDocument)
            For Each oPort As SymbolPort In GetPorts(acTrans, acTrans.GetObject(SymbolID, OpenMode.ForRead))
                If oLines.Any(Function(l) Near(l.GetPoint3dAt(0), oPort.At) OrElse Near(l.GetPoint3dAt(l.NumberOfVertices - 1), oPort.At)) Then
                    bConnected = True
                    Continue For
                End If
                For Each oLine As Polyline In oLines
                    If DistanceAlong(oLine, oPort.At) < 0 Then Continue For
                    If Not FreeCollinearPorts.Contains(oPort.ID) Then FreeCollinearPorts.Add(oPort.ID)
                    If Not oLinesFound.Contains(oLine.ObjectId) Then oLinesFound.Add(oLine.ObjectId)
                Next
            Next
            acTrans.Commit()
        End Using
        ConnectionLines = oLinesFound.ToArray()
        Return bConnected
    End Function

    ''' <summary>
    ''' Joins the symbol to the connection lines on which its free ports lie (as found by
    ''' IsSymbolPortConnected, here taken where the symbol is now): each such line is split at the
    ''' ports, the line keeping its part up to the port nearest its start and a copy of it (with
    ''' its data, without its label) taking the part from the farthest port to its end. The part
    ''' between the ports (under the symbol) goes.
    ''' </summary>
    Public Shared Sub UpdateConnectionNearSymbol(ByVal oDocument As Document, ByVal SymbolID As ObjectId, ByVal ConnectionLines As ObjectId(), ByVal FreeCollinearPorts As ObjectIdCollection)
        If ConnectionLines Is Nothing OrElse FreeCollinearPorts Is Nothing OrElse FreeCollinearPorts.Count = 0 Then Exit Sub
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
            Dim oSymbol As BlockReference = acTrans.GetObject(SymbolID, OpenMode.ForRead)
            Dim oPorts As List(Of SymbolPort) = GetPorts(acTrans, oSymbol).Where(Function(p) FreeCollinearPorts.Contains(p.ID) OrElse p.ID = SymbolID).ToList()
            For Each oLineID As ObjectId In ConnectionLines
                If oLineID.IsNull OrElse oLineID.IsErased Then Continue For
                Dim oLine As Polyline = acTrans.GetObject(oLineID, OpenMode.ForRead)
                Dim oOnLine = oPorts.Select(Function(p) New With {.Port = p, .Along = DistanceAlong(oLine, p.At)}).Where(Function(p) p.Along >= 0).OrderBy(Function(p) p.Along).ToList()
                If oOnLine.Count = 0 Then Continue For
                SplitLine(acTrans, oDocument, oLine, oOnLine.First().Port.At, oOnLine.First().Along, oOnLine.Last().Port.At, oOnLine.Last().Along)
            Next
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Cuts the line at two points along it (the same point twice for one port): the line ends at
    ''' the first, a copy of it starts at the second.
    ''' </summary>
    Private Shared Sub SplitLine(ByVal acTrans As Transaction, ByVal oDocument As Document, ByVal oLine As Polyline, ByVal oFirst As Point3d, ByVal dFirst As Double, ByVal oLast As Point3d, ByVal dLast As Double)
        ' The vertices before the first cut and after the last one.
        Dim oBefore As New List(Of Point2d), oAfter As New List(Of Point2d)
        Dim dAt As Double = 0
        For i As Integer = 0 To oLine.NumberOfVertices - 1
            If i > 0 Then dAt += oLine.GetPoint3dAt(i - 1).DistanceTo(oLine.GetPoint3dAt(i))
            If dAt < dFirst - Tolerance Then oBefore.Add(oLine.GetPoint2dAt(i))
            If dAt > dLast + Tolerance Then oAfter.Add(oLine.GetPoint2dAt(i))
        Next
        oBefore.Add(New Point2d(oFirst.X, oFirst.Y))
        oAfter.Insert(0, New Point2d(oLast.X, oLast.Y))
        Dim oIds As New ObjectIdCollection From {oLine.ObjectId}
        Dim oMap As New IdMapping
        oDocument.Database.DeepCloneObjects(oIds, oLine.OwnerId, oMap, False)
        Dim oCopy As Polyline = acTrans.GetObject(oMap(oLine.ObjectId).Value, OpenMode.ForWrite)
        SetVertices(oCopy, oAfter)
        oLine.UpgradeOpen()
        SetVertices(oLine, oBefore)
        Call New ConnectionProperties(oDocument).RemoveAllDisplayTextHandlesFromLine(oCopy)
    End Sub

    Private Shared Sub SetVertices(ByVal oLine As Polyline, ByVal oPoints As List(Of Point2d))
        For i As Integer = 0 To oPoints.Count - 1
            If i < oLine.NumberOfVertices Then
                oLine.SetPointAt(i, oPoints(i))
            Else
                oLine.AddVertexAt(i, oPoints(i), 0, 0, 0)
            End If
        Next
        While oLine.NumberOfVertices > oPoints.Count
            oLine.RemoveVertexAt(oLine.NumberOfVertices - 1)
        End While
    End Sub

    ''' <summary>
    ''' Joins every symbol of the drawing to the connection lines on which its free ports lie
    ''' (IsSymbolPortConnected and UpdateConnectionNearSymbol for each).
    ''' </summary>
    Public Sub UpdateConnection(ByVal oDocument As Document)
        Dim oSymbolProperty As New SymbolProperty(oDocument)
        Dim oSymbols As New List(Of ObjectId)
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
            For Each oID As ObjectId In ModelSpace(acTrans, oDocument.Database)
                If oID.IsErased Then Continue For
                Dim oEntity As BlockReference = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), BlockReference)
                If oEntity IsNot Nothing AndAlso oSymbolProperty.IsValidSymbol(oEntity) AndAlso Not oSymbolProperty.IsHyDrawTerminator(oEntity) Then oSymbols.Add(oID)
            Next
            acTrans.Commit()
        End Using
        Using oDocument.LockDocument()
            For Each oID As ObjectId In oSymbols
                Dim oLines As ObjectId() = Nothing
                Dim oFree As New ObjectIdCollection
                IsSymbolPortConnected(oID, oLines, oFree)
                If oFree.Count > 0 Then UpdateConnectionNearSymbol(oDocument, oID, oLines, oFree)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The open document that holds the object (the active one when none does).
    ''' </summary>
    Friend Shared Function DocumentOf(ByVal oID As ObjectId) As Document
        For Each oDocument As Document In Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
            If oDocument.Database Is oID.Database Then Return oDocument
        Next
        Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    End Function

End Class
