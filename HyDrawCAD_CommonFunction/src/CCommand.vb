Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_Connections
Imports HyDrawCAD_InsertSymbol

''' <summary>
''' Commands and helpers that several parts of the program share: the status message, selection
''' of the program's symbols, ports and connection lines, symbol rotation, the connection lines at
''' a symbol's ports, stacks, terminators, design notes, envelopes and the block editor's symbol
''' scale. A symbol's ports are the PORT block references of its block (a port symbol whose block
''' is PORT is its own port), each at its insertion point and named by its PORT_NAME attribute;
''' a connection line is a polyline marked VESTHyDraw (ConnectionProperties).
''' </summary>
Partial Public Class CCommand

    ''' <summary>
    ''' The window that shows the status message while a long job runs (one for the session).
    ''' </summary>
    Private Shared oStatusForm As Form

    Private ReadOnly acDocument As Document

    ''' <summary>
    ''' For the active document.
    ''' </summary>
    Public Sub New()
        acDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    End Sub

    Public Sub New(ByVal oDocument As Document)
        acDocument = oDocument
    End Sub

#Region "Status message"

    ''' <summary>
    ''' Shows the message in a small window in the middle of the screen (replacing the one shown
    ''' before) until HideStausMessage.
    ''' </summary>
    Public Sub ShowStatusMessage(ByVal Message As String)
        If oStatusForm Is Nothing OrElse oStatusForm.IsDisposed Then
            oStatusForm = New Form With {.FormBorderStyle = FormBorderStyle.FixedToolWindow, .ShowInTaskbar = False, .TopMost = True,
                .StartPosition = FormStartPosition.CenterScreen, .ControlBox = False, .Size = New Size(320, 80)}
            oStatusForm.Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
        End If
        oStatusForm.Text = String.Empty
        oStatusForm.Controls(0).Text = Message
        If Not oStatusForm.Visible Then oStatusForm.Show()
        oStatusForm.Refresh()
    End Sub

    ''' <summary>
    ''' Closes the status message window.
    ''' </summary>
    Public Sub HideStausMessage()
        If oStatusForm Is Nothing Then Exit Sub
        If Not oStatusForm.IsDisposed Then oStatusForm.Close()
        oStatusForm = Nothing
    End Sub

#End Region
#Region "Selection"

    ''' <summary>
    ''' The program's objects of the pick-first selection, or, when none is selected, of a
    ''' selection asked with the message: symbols (components, sub-systems), port symbols,
    ''' connection lines and envelopes, as the switches say. With AllowMultiple False only a
    ''' selection of exactly one such object counts (else the result is empty). Never Nothing.
    ''' </summary>
    Public Shared Function SelectSymbolsPortConnectionLinesWithActiveSelection(ByVal oDocument As Document, ByVal AllowMultiple As Boolean, ByVal IncludeSymbols As Boolean,
                                                                               ByVal IncludePorts As Boolean, ByVal IncludeConnectionLines As Boolean,
                                                                               ByVal IncludeEnvelopes As Boolean, ByVal Message As String) As ObjectIdCollection
        Dim oResult As New ObjectIdCollection
        If oDocument Is Nothing Then Return oResult
        Dim oSymbolProperty As New SymbolProperty(oDocument)
        Dim oConnectionProperties As New ConnectionProperties(oDocument)
        Dim fnWanted = Function(oEntity As Entity) As Boolean
                           If oSymbolProperty.IsEnvelope(oEntity) Then Return IncludeEnvelopes
                           If oConnectionProperties.IsValidConnectionLine(oEntity) Then Return IncludeConnectionLines
                           If Not TypeOf oEntity Is BlockReference OrElse Not oSymbolProperty.IsValidSymbol(oEntity) Then Return False
                           If oSymbolProperty.IsPortSymbol(oEntity) Then Return IncludePorts
                           Return IncludeSymbols AndAlso Not oSymbolProperty.IsHyDrawTerminator(oEntity)
                       End Function
        Dim oSelection As PromptSelectionResult = oDocument.Editor.SelectImplied()
        If oSelection.Status <> PromptStatus.OK Then
            Dim oOptions As New PromptSelectionOptions With {.MessageForAdding = Message, .SingleOnly = Not AllowMultiple}
            oSelection = oDocument.Editor.GetSelection(oOptions)
            If oSelection.Status <> PromptStatus.OK Then Return oResult
        End If
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
            For Each oID As ObjectId In oSelection.Value.GetObjectIds()
                Dim oEntity As Entity = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), Entity)
                If oEntity IsNot Nothing AndAlso fnWanted(oEntity) Then oResult.Add(oID)
            Next
            acTrans.Commit()
        End Using
        If Not AllowMultiple AndAlso oResult.Count > 1 Then oResult.Clear()
        Return oResult
    End Function

    ''' <summary>
    ''' The program's symbols (components, ports, sub-systems, envelopes) of the pick-first
    ''' selection (when UseActiveSelection and there is one) or of a selection asked for. False
    ''' when the selection is cancelled; an empty collection when nothing of the program was
    ''' selected.
    ''' </summary>
    Public Shared Function SelectSymbols(ByVal oDocument As Document, ByRef SymbolIDs As ObjectIdCollection, ByVal UseActiveSelection As Boolean) As Boolean
        SymbolIDs = New ObjectIdCollection
        If oDocument Is Nothing Then Return False
        Dim oSelection As PromptSelectionResult = Nothing
        If UseActiveSelection Then oSelection = oDocument.Editor.SelectImplied()
        If oSelection Is Nothing OrElse oSelection.Status <> PromptStatus.OK Then
            oSelection = oDocument.Editor.GetSelection(New PromptSelectionOptions With {.MessageForAdding = "Select symbols"})
            If oSelection.Status = PromptStatus.Cancel Then Return False
            If oSelection.Status <> PromptStatus.OK Then Return True
        End If
        Dim oSymbolProperty As New SymbolProperty(oDocument)
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
            For Each oID As ObjectId In oSelection.Value.GetObjectIds()
                Dim oEntity As Entity = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), Entity)
                If oEntity IsNot Nothing AndAlso oSymbolProperty.IsValidSymbol(oEntity) Then SymbolIDs.Add(oID)
            Next
            acTrans.Commit()
        End Using
        Return True
    End Function

    ''' <summary>
    ''' The entities of the current space whose extents hold the point (a crossing selection of a
    ''' point's small square).
    ''' </summary>
    Public Function SelectPolygonCrossing(ByVal oPoint As Point3d) As ObjectIdCollection
        Return SelectCrossing(New Extents3d(New Point3d(oPoint.X - Tolerance, oPoint.Y - Tolerance, 0), New Point3d(oPoint.X + Tolerance, oPoint.Y + Tolerance, 0)), ObjectId.Null)
    End Function

    ''' <summary>
    ''' The other entities of the current space whose extents meet the entity's extents (a
    ''' crossing selection of the polygon round the entity).
    ''' </summary>
    Public Function SelectPolygonCrossing(ByVal EntityID As ObjectId) As ObjectIdCollection
        Dim oExtents As Extents3d
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            oExtents = CType(acTrans.GetObject(EntityID, OpenMode.ForRead), Entity).GeometricExtents
            acTrans.Commit()
        End Using
        Return SelectCrossing(oExtents, EntityID)
    End Function

    Private Function SelectCrossing(ByVal oBox As Extents3d, ByVal ExceptID As ObjectId) As ObjectIdCollection
        Dim oResult As New ObjectIdCollection
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            For Each oID As ObjectId In CType(acTrans.GetObject(acDocument.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                If oID.IsErased OrElse oID = ExceptID Then Continue For
                Dim oEntity As Entity = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), Entity)
                If oEntity Is Nothing Then Continue For
                Dim oExtents As Extents3d
                Try
                    oExtents = oEntity.GeometricExtents
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Continue For
                End Try
                If oExtents.MinPoint.X <= oBox.MaxPoint.X + Tolerance AndAlso oExtents.MaxPoint.X >= oBox.MinPoint.X - Tolerance AndAlso
                   oExtents.MinPoint.Y <= oBox.MaxPoint.Y + Tolerance AndAlso oExtents.MaxPoint.Y >= oBox.MinPoint.Y - Tolerance Then oResult.Add(oID)
            Next
            acTrans.Commit()
        End Using
        Return oResult
    End Function

    ''' <summary>
    ''' The envelopes (polylines marked VESTHyDrawEnv) of the drawing's model space.
    ''' </summary>
    Public Shared Function SelectAllHyDrawEnvelope(ByVal oDocument As Document) As ObjectId()
        Dim oResult As New List(Of ObjectId)
        Dim oSymbolProperty As New SymbolProperty(oDocument)
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
            For Each oID As ObjectId In ModelSpace(acTrans, oDocument.Database)
                If oID.IsErased Then Continue For
                Dim oEntity As Polyline = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), Polyline)
                If oEntity IsNot Nothing AndAlso oSymbolProperty.IsEnvelope(oEntity) Then oResult.Add(oID)
            Next
            acTrans.Commit()
        End Using
        Return oResult.ToArray()
    End Function

#End Region

    ''' <summary>
    ''' How near two points must be to count as one (drawing units).
    ''' </summary>
    Friend Const Tolerance As Double = 0.001

    Friend Shared Function ModelSpace(ByVal acTrans As Transaction, ByVal oDatabase As Database) As BlockTableRecord
        Dim oTable As BlockTable = acTrans.GetObject(oDatabase.BlockTableId, OpenMode.ForRead)
        Return acTrans.GetObject(oTable(BlockTableRecord.ModelSpace), OpenMode.ForRead)
    End Function

    ''' <summary>
    ''' The object of a decimal handle text, or Null when there is none or it is erased.
    ''' </summary>
    Friend Shared Function IdOfHandle(ByVal oDatabase As Database, ByVal DecimalHandle As String) As ObjectId
        Dim lHandle As Long
        If Not Long.TryParse(DecimalHandle, lHandle) Then Return ObjectId.Null
        Try
            Dim oID As ObjectId = oDatabase.GetObjectId(False, New Handle(lHandle), 0)
            If oID.IsNull OrElse oID.IsErased Then Return ObjectId.Null
            Return oID
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return ObjectId.Null
        End Try
    End Function

    ''' <summary>
    ''' The texts (1000 groups) of the entity's xdata of that application, or an empty list.
    ''' </summary>
    Friend Shared Function XDataTexts(ByVal oEntity As DBObject, ByVal AppName As String) As List(Of String)
        Dim oBuffer As ResultBuffer = oEntity.GetXDataForApplication(AppName)
        If oBuffer Is Nothing Then Return New List(Of String)
        Return oBuffer.AsArray().Where(Function(t) t.TypeCode = DxfCode.ExtendedDataAsciiString).Select(Function(t) CStr(t.Value)).ToList()
    End Function

    ''' <summary>
    ''' Registers the application in the drawing when it is not yet.
    ''' </summary>
    Friend Shared Sub RegisterApp(ByVal acTrans As Transaction, ByVal oDatabase As Database, ByVal AppName As String)
        Dim oTable As RegAppTable = acTrans.GetObject(oDatabase.RegAppTableId, OpenMode.ForRead)
        If oTable.Has(AppName) Then Exit Sub
        oTable.UpgradeOpen()
        Dim oRecord As New RegAppTableRecord With {.Name = AppName}
        oTable.Add(oRecord)
        acTrans.AddNewlyCreatedDBObject(oRecord, True)
    End Sub

End Class
