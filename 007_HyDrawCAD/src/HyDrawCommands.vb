Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' The entry point's own actions on the drawing: a double-click on a jumping reference jumps to its
''' connection line (the line is selected).
''' </summary>
Public Class HyDrawCommands

    Private Shared mbDoubleClickRegistered As Boolean

    ''' <summary>Attaches the double-click action for jumping references (once).</summary>
    Public Shared Sub RegisterDoubleClickActionMethodForJumpingReference()
        If mbDoubleClickRegistered Then Exit Sub
        AddHandler Application.BeginDoubleClick, AddressOf OnBeginDoubleClick
        mbDoubleClickRegistered = True
    End Sub

    ''' <summary>
    ''' A double-click picks the object under the cursor first: when that is one jumping reference,
    ''' its connection line (the handle in item 7 of its JumpingReference xdata) becomes the
    ''' selection.
    ''' </summary>
    Private Shared Sub OnBeginDoubleClick(ByVal sender As Object, ByVal e As BeginDoubleClickEventArgs)
        JumpToConnection()
    End Sub

    ''' <summary>
    ''' When the selection is one jumping reference, selects its connection line instead.
    ''' </summary>
    Friend Shared Sub JumpToConnection()
        Try
            Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
            If oDoc Is Nothing Then Exit Sub
            Dim oPicked As PromptSelectionResult = oDoc.Editor.SelectImplied()
            If oPicked.Status <> PromptStatus.OK OrElse oPicked.Value.Count <> 1 Then Exit Sub
            Dim oLine As ObjectId = ObjectId.Null
            Using oTrans As OpenCloseTransaction = oDoc.Database.TransactionManager.StartOpenCloseTransaction()
                Dim oRef As BlockReference = TryCast(oTrans.GetObject(oPicked.Value.GetObjectIds()(0), OpenMode.ForRead), BlockReference)
                If oRef Is Nothing Then Exit Sub
                Dim oData As ResultBuffer = oRef.GetXDataForApplication("JumpingReference")
                If oData Is Nothing OrElse oData.AsArray().Length < 7 Then Exit Sub
                Dim lHandle As Long
                If Not Long.TryParse(CStr(oData.AsArray()(6).Value), lHandle) Then Exit Sub
                oLine = IdOfHandle(oDoc.Database, lHandle)
            End Using
            If Not oLine.IsNull AndAlso Not oLine.IsErased Then oDoc.Editor.SetImpliedSelection(New ObjectId() {oLine})
        Catch ex As System.Exception
            log("double click " & ex.Message)
        End Try
    End Sub

    ''' <summary>The object of a handle in the database; Null when there is none.</summary>
    Friend Shared Function IdOfHandle(ByVal oDatabase As Database, ByVal lHandle As Long) As ObjectId
        Try
            Return oDatabase.GetObjectId(False, New Handle(lHandle), 0)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return ObjectId.Null
        End Try
    End Function

End Class
