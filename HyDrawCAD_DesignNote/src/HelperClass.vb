Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Design notes of symbols, envelopes and connections. An entity with a design note holds the
''' note in its HyDrawDesignNotes xdata and the handle of the note's icon (a block reference in
''' the same space, decimal text in a 1000 group) in its DesignNoteIconToEntity xdata; the icon
''' itself has HyDrawDesignNotes xdata but no DesignNoteIconToEntity (part 007's
''' IsDesignNoteEntity tells icons apart so).
''' </summary>
Public Class HelperClass

    Public Const DesignNoteAppName As String = "HyDrawDesignNotes"
    Public Const IconLinkAppName As String = "DesignNoteIconToEntity"

    ''' <summary>
    ''' Moves the design-note icon of the entity by the matrix (the entity's own displacement),
    ''' inside the caller's transaction. Nothing happens when the entity has no icon or its icon is
    ''' gone. IsPort says that the entity is a port symbol; part 007 passes it for ports and symbols,
    ''' and a port's icon moves like any other.
    ''' </summary>
    Public Shared Sub RelocateDesignNoteIcon(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal matrix As Matrix3d, Optional ByVal IsPort As Boolean = False)
        Dim reBuf As ResultBuffer = oEntity.GetXDataForApplication(IconLinkAppName)
        If reBuf Is Nothing Then Exit Sub
        For Each typeValue As TypedValue In reBuf.AsArray()
            If typeValue.TypeCode <> DxfCode.ExtendedDataAsciiString Then Continue For
            Dim lHandle As Long
            If Not Long.TryParse(CStr(typeValue.Value), lHandle) Then Continue For
            Dim iconId As ObjectId
            Try
                iconId = oEntity.ObjectId.Database.GetObjectId(False, New Handle(lHandle), 0)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Continue For
            End Try
            If iconId.IsErased Then Continue For
            Dim oIcon As Entity = acTrans.GetObject(iconId, OpenMode.ForWrite)
            oIcon.TransformBy(matrix)
        Next
    End Sub

End Class
