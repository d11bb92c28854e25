Imports System.Xml.Linq
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_InsertSymbol

''' <summary>
''' The labels of a connection line as part 007's event handler keeps them after the host's editing
''' commands. A label's HyDrawConText xdata holds, after its line's decimal handle, the decimal
''' handle of the label at the line's other end ("" when there is none) and whether the user placed
''' it (1070: 1).
''' </summary>
Partial Public Class ConnectionProperties

    ''' <summary>Marks the MText (open in the transaction) as the label of the line.</summary>
    Public Sub AddConXdataToDisplayText(ByVal acTrans As Transaction, ByVal oText As MText, ByVal oLine As Polyline)
        RegisterApp(acTrans, acDocument.Database, ConTextAppName)
        If Not oText.IsWriteEnabled Then oText.UpgradeOpen()
        oText.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, ConTextAppName),
            New TypedValue(DxfCode.ExtendedDataAsciiString, oLine.Handle.Value.ToString()))
    End Sub

    ''' <summary>Records the label (its decimal handle) in the line's xdata.</summary>
    Public Sub AddDisplayTextHandleinConLine(ByVal oLine As Polyline, ByVal TextHandle As String)
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Dim oEntity As Entity = acTrans.GetObject(oLine.ObjectId, OpenMode.ForRead)
            Dim oXml As XElement = If(ReadXDataXml(oEntity, AppName), New XElement("Connection"))
            oXml.DescendantsAndSelf("DisplayText").Remove()
            oXml.Add(New XElement("DisplayText", New XAttribute("Text", TextHandle)))
            WriteXDataXml(acTrans, oEntity, AppName, oXml)
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>The decimal handle of the label at the other end of the label's line, or "".</summary>
    Public Function GetOtherSideDisplayTextHandle(ByVal TextID As ObjectId) As String
        If TextID.IsNull OrElse TextID.IsErased Then Return String.Empty
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Dim oData As ResultBuffer = acTrans.GetObject(TextID, OpenMode.ForRead).GetXDataForApplication(ConTextAppName)
            acTrans.Commit()
            If oData Is Nothing Then Return String.Empty
            Dim aValues As TypedValue() = oData.AsArray()
            Return If(aValues.Length > 2, CStr(aValues(2).Value), String.Empty)
        End Using
    End Function

    ''' <summary>Records in the label's xdata that the user has placed it.</summary>
    Public Sub InsertTextModifiedXData(ByVal oText As MText, ByVal acTrans As Transaction)
        Dim oData As ResultBuffer = oText.GetXDataForApplication(ConTextAppName)
        If oData Is Nothing Then Exit Sub
        Dim aValues As List(Of TypedValue) = oData.AsArray().ToList()
        While aValues.Count < 3
            aValues.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, String.Empty))
        End While
        If aValues.Count > 3 Then aValues.RemoveRange(3, aValues.Count - 3)
        aValues.Add(New TypedValue(1070, CShort(1)))
        If Not oText.IsWriteEnabled Then oText.UpgradeOpen()
        oText.XData = New ResultBuffer(aValues.ToArray())
    End Sub

    ''' <summary>
    ''' Moves the line's labels by the line's displacement: its label (UpdateStart) and the label at
    ''' its other end (UpdateEnd), except those in Excluded.
    ''' </summary>
    Public Sub UpdateLocationDisplayText(ByVal oLine As Polyline, ByVal acTrans As Transaction, ByVal Displacement As Matrix3d,
                                         ByVal UpdateStart As Boolean, ByVal UpdateEnd As Boolean, Optional ByVal Excluded As ObjectIdCollection = Nothing)
        Dim oStart As ObjectId = IdOf(GetHandleOfDisplayText(oLine))
        Dim oEnd As ObjectId = If(oStart.IsNull, ObjectId.Null, IdOf(GetOtherSideDisplayTextHandle(oStart)))
        For Each oPair In {Tuple.Create(oStart, UpdateStart), Tuple.Create(oEnd, UpdateEnd)}
            If Not oPair.Item2 OrElse oPair.Item1.IsNull OrElse oPair.Item1.IsErased Then Continue For
            If Excluded IsNot Nothing AndAlso Excluded.Contains(oPair.Item1) Then Continue For
            Dim oText As Entity = acTrans.GetObject(oPair.Item1, OpenMode.ForWrite)
            oText.TransformBy(Displacement)
        Next
    End Sub

    Private Function IdOf(ByVal sHandle As String) As ObjectId
        Dim lHandle As Long
        If Not Long.TryParse(sHandle, lHandle) Then Return ObjectId.Null
        Try
            Return acDocument.Database.GetObjectId(False, New Handle(lHandle), 0)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return ObjectId.Null
        End Try
    End Function

End Class
