Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Jumping references: blocks that stand for the far end of a connection. A reference holds its
''' connection in its JumpingReference xdata; the seventh item (the application name counted as the
''' first) is the connection's handle as decimal text, as part 007 reads it.
''' </summary>
Public Class ClsJumpingReferance

    Private Const AppName As String = "JumpingReference"
    Private Const ConnectionItem As Integer = 6

    ''' <summary>
    ''' Links a copied jumping reference to a connection of the active drawing: the reference's
    ''' connection handle becomes ConnectionHandle. Both handles are decimal text. A reference
    ''' without that item is left alone.
    ''' </summary>
    Public Sub CopyJumpingReference(ByVal ReferenceHandle As String, ByVal ConnectionHandle As String)
        Dim oDb As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using acTrans As Transaction = oDb.TransactionManager.StartTransaction()
            Dim oRefId As ObjectId = oDb.GetObjectId(False, New Handle(CLng(ReferenceHandle)), 0)
            Dim oRef As Entity = acTrans.GetObject(oRefId, OpenMode.ForRead)
            Dim reBuf As ResultBuffer = oRef.GetXDataForApplication(AppName)
            If reBuf IsNot Nothing Then
                Dim aValues As TypedValue() = reBuf.AsArray()
                If aValues.Length > ConnectionItem Then
                    aValues(ConnectionItem) = New TypedValue(aValues(ConnectionItem).TypeCode, ConnectionHandle)
                    oRef.UpgradeOpen()
                    oRef.XData = New ResultBuffer(aValues)
                End If
            End If
            acTrans.Commit()
        End Using
    End Sub

End Class
