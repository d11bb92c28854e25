Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Orifice discs: small discs placed on a connection line against the symbol the line is connected
''' to, lying along the line.
''' </summary>
Public Class InsertOrificeDisk

    ''' <summary>
    ''' Finds the connection line (a polyline in the symbol's space) that ends at the symbol and
    ''' returns where a disc of the diameter lies on it: half a diameter along the line from that
    ''' end. A port connects at its insertion point, so its line must end within a diameter of it;
    ''' any other symbol takes a line ending within a diameter of its outline. Of several lines the
    ''' one ending nearest the insertion point counts. Handleofconline gets that line's handle as
    ''' decimal text; with no such line it stays as it was and the symbol's insertion point comes
    ''' back.
    ''' </summary>
    Public Function GetConnectedLineWithAllignment(ByVal acTrans As Transaction, ByVal oDocument As Document, ByVal SymbolBlkref As BlockReference,
                                                   ByVal dia As Double, ByRef Handleofconline As String, ByVal IsPort As Boolean) As Point3d
        Dim ptSymbol As Point3d = SymbolBlkref.Position
        Dim oExt As Extents3d = SymbolBlkref.GeometricExtents
        Dim dBest As Double = Double.MaxValue
        Dim ptResult As Point3d = ptSymbol
        Dim oSpace As BlockTableRecord = acTrans.GetObject(SymbolBlkref.OwnerId, OpenMode.ForRead)
        For Each oId As ObjectId In oSpace
            Dim oLine As Polyline = TryCast(acTrans.GetObject(oId, OpenMode.ForRead), Polyline)
            If oLine Is Nothing OrElse oLine.NumberOfVertices < 2 Then Continue For
            Dim iLast As Integer = oLine.NumberOfVertices - 1
            ' Each end with the vertex next to it, which gives the line's direction there.
            For Each aEnd As Integer() In {New Integer() {0, 1}, New Integer() {iLast, iLast - 1}}
                Dim ptEnd As Point3d = oLine.GetPoint3dAt(aEnd(0))
                Dim bTouches As Boolean
                If IsPort Then
                    bTouches = ptEnd.DistanceTo(ptSymbol) <= dia
                Else
                    bTouches = ptEnd.X >= oExt.MinPoint.X - dia AndAlso ptEnd.X <= oExt.MaxPoint.X + dia AndAlso
                               ptEnd.Y >= oExt.MinPoint.Y - dia AndAlso ptEnd.Y <= oExt.MaxPoint.Y + dia
                End If
                If Not bTouches OrElse ptEnd.DistanceTo(ptSymbol) >= dBest Then Continue For
                Dim ptNext As Point3d = oLine.GetPoint3dAt(aEnd(1))
                Dim dLength As Double = ptEnd.DistanceTo(ptNext)
                If dLength = 0 Then Continue For
                dBest = ptEnd.DistanceTo(ptSymbol)
                Dim dAlong As Double = Math.Min(dia / 2, dLength) / dLength
                ptResult = New Point3d(ptEnd.X + (ptNext.X - ptEnd.X) * dAlong, ptEnd.Y + (ptNext.Y - ptEnd.Y) * dAlong, ptEnd.Z + (ptNext.Z - ptEnd.Z) * dAlong)
                Handleofconline = CStr(oLine.Handle.Value)
            Next
        Next
        Return ptResult
    End Function

End Class
