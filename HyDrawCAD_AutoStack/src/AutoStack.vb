Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Stacks of symbols: symbols placed side by side in one direction. Each member's StackData xdata
''' holds the members' handles as decimal text (1000 groups) and the stack option (a 1070 group),
''' as part 007 reads them.
''' </summary>
Public Class AutoStack

    Private Const AppName As String = "StackData"

    ''' <summary>
    ''' Closes the gaps that erased members left in a stack. StackedObjectIDs are the members left;
    ''' StackOption is the stack's direction as the symbols lie (1 to the right, 2 to the left,
    ''' 3 upwards, 4 downwards; part 007 turns the stored option by the symbols' rotation first).
    ''' The member first in that direction stays; each next one moves against the direction until
    ''' it touches the one before. Every member's StackData then keeps only the handles of the
    ''' members left.
    ''' </summary>
    Public Shared Sub StackSymAfterErase(ByVal StackedObjectIDs As ObjectIdCollection, ByVal StackOption As Integer)
        If StackOption < 1 OrElse StackOption > 4 Then Exit Sub
        Dim oIds As New List(Of ObjectId)
        For Each oId As ObjectId In StackedObjectIDs
            If Not oId.IsNull AndAlso Not oId.IsErased Then oIds.Add(oId)
        Next
        If oIds.Count = 0 Then Exit Sub
        ' The direction as a unit vector: 1 +X, 2 -X, 3 +Y, 4 -Y.
        Dim vDir As Vector3d = {New Vector3d(1, 0, 0), New Vector3d(-1, 0, 0), New Vector3d(0, 1, 0), New Vector3d(0, -1, 0)}(StackOption - 1)
        Dim fnAlong = Function(p As Point3d) p.X * vDir.X + p.Y * vDir.Y
        Dim oDb As Database = oIds(0).Database
        Using acTrans As Transaction = oDb.TransactionManager.StartTransaction()
            Dim oMembers As New List(Of BlockReference)
            For Each oId As ObjectId In oIds
                oMembers.Add(acTrans.GetObject(oId, OpenMode.ForWrite))
            Next
            ' Along the direction: where a member starts (its near side) and ends (its far side).
            Dim fnStart = Function(b As BlockReference) Math.Min(fnAlong(b.GeometricExtents.MinPoint), fnAlong(b.GeometricExtents.MaxPoint))
            Dim fnEnd = Function(b As BlockReference) Math.Max(fnAlong(b.GeometricExtents.MinPoint), fnAlong(b.GeometricExtents.MaxPoint))
            oMembers = oMembers.OrderBy(fnStart).ToList()
            For i As Integer = 1 To oMembers.Count - 1
                Dim dGap As Double = fnStart(oMembers(i)) - fnEnd(oMembers(i - 1))
                If dGap > 0 Then oMembers(i).TransformBy(Matrix3d.Displacement(vDir * -dGap))
            Next
            Dim oHandles As New HashSet(Of String)(oMembers.Select(Function(b) CStr(b.Handle.Value)))
            For Each oMember As BlockReference In oMembers
                Dim reBuf As ResultBuffer = oMember.GetXDataForApplication(AppName)
                If reBuf Is Nothing Then Continue For
                Dim aKept As TypedValue() = reBuf.AsArray().Where(Function(t) t.TypeCode <> DxfCode.ExtendedDataAsciiString OrElse oHandles.Contains(CStr(t.Value))).ToArray()
                oMember.XData = New ResultBuffer(aKept)
            Next
            acTrans.Commit()
        End Using
    End Sub

End Class
