Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2022_Utility

''' <summary>
''' The connection lines of a drawing's model space, keyed by their ids. An end of a line meets a
''' port when it lies on the insertion point of a PORT block reference (nested in a symbol's block,
''' or one in model space), else it meets another line when it lies on that line away from its
''' ends (a junction, drawn with a dot). A horizontal segment jumps over each line that crosses it
''' elsewhere, with a half circle of twice the drawing's connector size as radius.
''' </summary>
Public Class Connections

    Private Const Tolerance As Double = 0.001

    Private ReadOnly acDocument As Document

    Public ReadOnly Property Connections As New Dictionary(Of ObjectId, Connection)

    Public Sub New(ByVal oDocument As Document)
        acDocument = oDocument
    End Sub

    Default Public ReadOnly Property Item(ByVal ConnectionID As ObjectId) As Connection
        Get
            Return Connections(ConnectionID)
        End Get
    End Property

    Public Function GetConnectionsCollection() As Dictionary(Of ObjectId, Connection)
        Return Connections
    End Function

    Public Sub ReadConnections()
        Connections.Clear()
        Dim dJumpRadius As Double = 2 * CUtility.ReadData(acDocument).ConnectorSize
        Dim oProps As New ConnectionProperties(acDocument)
        Dim oLines As New List(Of Polyline)
        Dim oPorts As New List(Of Tuple(Of ObjectId, ObjectId, Point2d))
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Dim oTable As BlockTable = acTrans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForRead)
            For Each oID As ObjectId In CType(acTrans.GetObject(oTable(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                Dim oEntity As Entity = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), Entity)
                If oEntity Is Nothing Then Continue For
                If oProps.IsValidConnectionLine(oEntity) Then
                    oLines.Add(oEntity)
                ElseIf TypeOf oEntity Is BlockReference Then
                    AddPorts(acTrans, oEntity, oPorts)
                End If
            Next
            For Each oLine As Polyline In oLines
                Dim oConnection As New Connection With {.ObjectId = oLine.ObjectId}
                Dim oStart As Point2d = oLine.GetPoint2dAt(0), oEnd As Point2d = oLine.GetPoint2dAt(oLine.NumberOfVertices - 1)
                Dim oPort = oPorts.FirstOrDefault(Function(p) Near(p.Item3, oStart))
                If oPort IsNot Nothing Then
                    oConnection.StartConnectedToSymbolID = oPort.Item1
                    oConnection.StartConnectedToPortID = oPort.Item2
                Else
                    oConnection.isStartContsToConnection = oLines.Any(Function(o) o IsNot oLine AndAlso OnLine(o, oStart))
                End If
                oPort = oPorts.FirstOrDefault(Function(p) Near(p.Item3, oEnd))
                If oPort IsNot Nothing Then
                    oConnection.EndConnectedToSymbolID = oPort.Item1
                    oConnection.EndConnectedToPortID = oPort.Item2
                Else
                    oConnection.isEndContsToConnection = oLines.Any(Function(o) o IsNot oLine AndAlso OnLine(o, oEnd))
                End If
                For Each oOther As Polyline In oLines.Where(Function(o) o IsNot oLine)
                    AddJumperPoints(oLine, oOther, dJumpRadius, oConnection.JumperPoints)
                Next
                Connections.Add(oLine.ObjectId, oConnection)
            Next
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' The ports of a model-space block reference: itself when its block is PORT, else the PORT
    ''' references of its block, at their place in the drawing.
    ''' </summary>
    Private Shared Sub AddPorts(ByVal acTrans As Transaction, ByVal oSymbol As BlockReference, ByVal oPorts As List(Of Tuple(Of ObjectId, ObjectId, Point2d)))
        If oSymbol.Name.ToUpperInvariant() = "PORT" Then
            oPorts.Add(Tuple.Create(oSymbol.ObjectId, oSymbol.ObjectId, New Point2d(oSymbol.Position.X, oSymbol.Position.Y)))
            Return
        End If
        For Each oID As ObjectId In CType(acTrans.GetObject(oSymbol.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            Dim oPort As BlockReference = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), BlockReference)
            If oPort Is Nothing OrElse oPort.Name.ToUpperInvariant() <> "PORT" Then Continue For
            Dim oAt As Point3d = oPort.Position.TransformBy(oSymbol.BlockTransform)
            oPorts.Add(Tuple.Create(oSymbol.ObjectId, oID, New Point2d(oAt.X, oAt.Y)))
        Next
    End Sub

    ''' <summary>
    ''' True when the point lies on a segment of the line and not on the line's ends.
    ''' </summary>
    Private Shared Function OnLine(ByVal oLine As Polyline, ByVal oPoint As Point2d) As Boolean
        If Near(oPoint, oLine.GetPoint2dAt(0)) OrElse Near(oPoint, oLine.GetPoint2dAt(oLine.NumberOfVertices - 1)) Then Return False
        For i As Integer = 0 To oLine.NumberOfVertices - 2
            Dim a As Point2d = oLine.GetPoint2dAt(i), b As Point2d = oLine.GetPoint2dAt(i + 1)
            Dim dLength As Double = Math.Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
            If dLength = 0 Then Continue For
            Dim dAlong As Double = ((oPoint.X - a.X) * (b.X - a.X) + (oPoint.Y - a.Y) * (b.Y - a.Y)) / dLength
            Dim dAcross As Double = ((oPoint.Y - a.Y) * (b.X - a.X) - (oPoint.X - a.X) * (b.Y - a.Y)) / dLength
            If Math.Abs(dAcross) <= Tolerance AndAlso dAlong >= -Tolerance AndAlso dAlong <= dLength + Tolerance Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Adds, for each crossing of a horizontal segment of the line with a non-horizontal segment of
    ''' the other, the two points where the jump leaves and rejoins the line (in its direction),
    ''' when the jump lies inside both segments.
    ''' </summary>
    Private Shared Sub AddJumperPoints(ByVal oLine As Polyline, ByVal oOther As Polyline, ByVal dRadius As Double, ByVal oPoints As Point2dCollection)
        For i As Integer = 0 To oLine.NumberOfVertices - 2
            Dim a As Point2d = oLine.GetPoint2dAt(i), b As Point2d = oLine.GetPoint2dAt(i + 1)
            If Math.Abs(a.Y - b.Y) > Tolerance Then Continue For
            For j As Integer = 0 To oOther.NumberOfVertices - 2
                Dim c As Point2d = oOther.GetPoint2dAt(j), d As Point2d = oOther.GetPoint2dAt(j + 1)
                If Math.Abs(c.Y - d.Y) <= Tolerance Then Continue For
                Dim t As Double = (a.Y - c.Y) / (d.Y - c.Y)
                If t * Math.Abs(d.Y - c.Y) < dRadius OrElse (1 - t) * Math.Abs(d.Y - c.Y) < dRadius Then Continue For
                Dim x As Double = c.X + t * (d.X - c.X)
                If x - dRadius < Math.Min(a.X, b.X) OrElse x + dRadius > Math.Max(a.X, b.X) Then Continue For
                Dim dSide As Double = If(b.X > a.X, dRadius, -dRadius)
                oPoints.Add(New Point2d(x - dSide, a.Y))
                oPoints.Add(New Point2d(x + dSide, a.Y))
            Next
        Next
    End Sub

    Private Shared Function Near(ByVal p As Point2d, ByVal q As Point2d) As Boolean
        Return Math.Abs(p.X - q.X) <= Tolerance AndAlso Math.Abs(p.Y - q.Y) <= Tolerance
    End Function

End Class
