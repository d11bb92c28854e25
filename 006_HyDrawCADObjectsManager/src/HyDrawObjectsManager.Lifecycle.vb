Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD_Connections
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem
Imports VestLocalization
Imports Polyline = Autodesk.AutoCAD.DatabaseServices.Polyline

Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication


    '------------------- Events -------------------



    Private Shared resManager As ResManager

    ''' <summary>
    ''' Leaves through a chain of early returns when there is no tracked drawing or when the
    ''' deactivated document's Name differs from it. Any exception is swallowed.
    ''' </summary>
    Private Sub oDocsManager_DocumentToBeDeactivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Return
        Try
            If ActiveDWGDocument Is Nothing Then Return
            If ActiveDWGDocument.Database Is Nothing Then Return
            If e.Document.Name <> ActiveDWGDocument.Name Then
                Return
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Handles only a newly created document that is already active: it becomes the tracked drawing
    ''' and gets the same database and command handlers that Initialize attaches.
    ''' </summary>
    Private Sub oDocsManager_DocumentCreated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            If e.Document Is Nothing Then Return
            If Not e.Document.IsActive Then Return

            ActiveDWGDocument = e.Document
            ' If no model exists yet for this window, ActiveHydrawSystem keeps whatever model was
            ' active before.
            If HyDSystemCol.ContainsKey(ActiveDWGDocument.Window.Handle) Then
                ActiveHydrawSystem = Nothing
                ActiveHydrawSystem = HyDSystemCol.Item(ActiveDWGDocument.Window.Handle)
            End If
            AddHandler ActiveDWGDocument.Database.ObjectModified, AddressOf ObjectModifiedHandler
            AddHandler ActiveDWGDocument.Database.ObjectErased, AddressOf ObjectErasedHandler
            AddHandler ActiveDWGDocument.Database.ObjectUnappended, AddressOf OnObjectUnappended
            AddHandler ActiveDWGDocument.Database.ObjectAppended, AddressOf OnObjectAppended
            ' Reappended objects go through the same collecting path as newly appended ones, so
            ' they are also added to NewSymbols when they qualify.
            AddHandler ActiveDWGDocument.Database.ObjectReappended, AddressOf OnObjectAppended
            AddHandler ActiveDWGDocument.CommandEnded, AddressOf CommandEndedHandler
            AddHandler ActiveDWGDocument.CommandWillStart, AddressOf CommandWillStartHandler
            AddHandler ActiveDWGDocument.CommandCancelled, AddressOf CommandCancelledHandler

        Catch ex As System.Exception
            Log("OBM oDocsManager_DocumentCreated exception")
        End Try
    End Sub

    ''' <summary>
    ''' When an appended object is unappended during a command, its item is dropped from the active
    ''' model.
    ''' </summary>
    Private Sub OnObjectUnappended(ByVal sender As Object, ByVal e As ObjectEventArgs)
        If Not Me.IsCommandActive Then Return
        If ActiveDWGDocument Is Nothing Then Return
        ' The key is the object's Handle.Value, the same Long key that GetItembyID uses in
        ' SaveItemIdOnDoubleClick.
        ActiveHydrawSystem.RemoveItembyID(e.DBObject.Handle.Value)
        ActiveSystemUpdated = True
    End Sub
    ''' <summary>
    ''' Collects qualifying objects appended during a command for later processing. No model item is
    ''' created here; only ids are recorded.
    ''' </summary>
    Private Sub OnObjectAppended(ByVal sender As Object, ByVal e As ObjectEventArgs)
        If Not Me.IsCommandActive Then Return
        If ActiveDWGDocument Is Nothing Then Return
        If ActiveDWGDocument.Database Is Nothing Then Return
        Try

            ' Two conditions must both hold: a command name must be in progress, and a model space
            ' id must be recorded for this window. Otherwise the object is ignored.
            If ActiveDWGDocument.CommandInProgress.ToUpperInvariant <> String.Empty And ModelSpaceObjectIDs.ContainsKey(ActiveDWGDocument.Window.Handle) Then
                ' Objects owned by any other block table record, such as block definitions, fail
                ' this owner comparison and are skipped.
                If ModelSpaceObjectIDs.Item(ActiveDWGDocument.Window.Handle).Equals(e.DBObject.OwnerId) Then 'Check if the object is appended in the Modelspace or not

                    If TypeOf e.DBObject Is BlockReference Then ' If its a BlockReference
                        ' Erased or effectively erased objects are skipped, and an id already in
                        ' NewSymbols is not added twice to either collection. Because
                        ' ObjectIdCollection.Contains is a linear search, each check grows with
                        ' the number of collected ids.
                        If Not e.DBObject.IsErased And Not e.DBObject.ObjectId.IsEffectivelyErased And
                            Not Me.NewSymbols.Contains(e.DBObject.ObjectId) Then
                            If Not Me.NewSymbols.Contains(e.DBObject.ObjectId) Then
                                Me.NewSymbols.Add(e.DBObject.ObjectId)
                                Me.SymbolsToProcessForItemID.Add(e.DBObject.ObjectId)
                            End If

                        End If
                    ElseIf TypeOf e.DBObject Is Polyline Then ' If its a Polyline
                        If Not e.DBObject.IsErased And Not e.DBObject.ObjectId.IsEffectivelyErased And
                            Not Me.NewSymbols.Contains(e.DBObject.ObjectId) Then
                            If Not Me.NewSymbols.Contains(e.DBObject.ObjectId) Then
                                Me.NewSymbols.Add(e.DBObject.ObjectId)
                                Me.SymbolsToProcessForItemID.Add(e.DBObject.ObjectId)
                            End If
                        End If
                    ElseIf TypeOf e.DBObject Is DBText Then
                        If Not e.DBObject.IsErased And Not e.DBObject.ObjectId.IsEffectivelyErased And
                            Not Me.NewSymbols.Contains(e.DBObject.ObjectId) Then
                            ' Texts are recorded in NewSymbols only and are not queued for item-ID
                            ' processing.
                            If Not Me.NewSymbols.Contains(e.DBObject.ObjectId) Then Me.NewSymbols.Add(e.DBObject.ObjectId)
                        End If
                    ElseIf TypeOf e.DBObject Is MText Then
                        If Not e.DBObject.IsErased And Not e.DBObject.ObjectId.IsEffectivelyErased And
                                Not Me.NewSymbols.Contains(e.DBObject.ObjectId) Then
                            If Not Me.NewSymbols.Contains(e.DBObject.ObjectId) Then Me.NewSymbols.Add(e.DBObject.ObjectId)
                        End If
                    End If
                End If
            End If
        Catch ex As System.Exception
        End Try


    End Sub

    Public Shared Sub TestMethod()
        MsgBox("Testing")
    End Sub

    Public Shared Sub SetResourceManager(oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' AutoCAD calls this when the add-in loads. It creates the shared collections, subscribes to
    ''' document-collection events, and, if a drawing is already open, hooks that drawing and builds
    ''' its model.
    ''' </summary>
    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize

        resManager = New VestLocalization.ResManager
        ModelSpaceObjectIDs = New Dictionary(Of IntPtr, ObjectId)
        ' This is true only when a drawing is already open at load time. Otherwise DocumentCreated
        ' later hooks the first active drawing.
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument IsNot Nothing Then
            ActiveDWGDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        End If

        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentCreated, AddressOf oDocsManager_DocumentCreated
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDeactivated, AddressOf oDocsManager_DocumentToBeDeactivated
        HyDSystemCol = New Dictionary(Of IntPtr, HyDSystem)
        ModifiedObjects = New ObjectIdCollection
        NewSymbols = New ObjectIdCollection
        SymbolsToProcessForItemID = New ObjectIdCollection
        If ActiveDWGDocument IsNot Nothing Then                                                    'GET CURRENT DRAWING VALUE
            AddHandler ActiveDWGDocument.Database.ObjectModified, AddressOf ObjectModifiedHandler
            AddHandler ActiveDWGDocument.Database.ObjectErased, AddressOf ObjectErasedHandler
            AddHandler ActiveDWGDocument.Database.ObjectAppended, AddressOf OnObjectAppended
            AddHandler ActiveDWGDocument.Database.ObjectReappended, AddressOf OnObjectAppended
            AddHandler ActiveDWGDocument.Database.ObjectUnappended, AddressOf OnObjectUnappended
            AddHandler ActiveDWGDocument.CommandEnded, AddressOf CommandEndedHandler
            AddHandler ActiveDWGDocument.CommandWillStart, AddressOf CommandWillStartHandler
            AddHandler ActiveDWGDocument.CommandCancelled, AddressOf CommandCancelledHandler

            ' The current drawing's model is built only when none exists for its window handle, so
            ' an existing model is not rebuilt.
            If Not HyDSystemCol.ContainsKey(ActiveDWGDocument.Window.Handle) Then PopulateObjectManager()
        End If

    End Sub

    ''' <summary>
    ''' Detaches the listed document-collection handlers and the tracked document's command
    ''' handlers.
    ''' </summary>
    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentCreated, AddressOf oDocsManager_DocumentCreated

        If ActiveDWGDocument IsNot Nothing Then                                                    'GET CURRENT DRAWING VALUE
            RemoveHandler ActiveDWGDocument.CommandEnded, AddressOf CommandEndedHandler
            RemoveHandler ActiveDWGDocument.CommandWillStart, AddressOf CommandWillStartHandler

            RemoveHandler ActiveDWGDocument.CommandCancelled, AddressOf CommandCancelledHandler
        End If

    End Sub

    ''' <summary>
    ''' Reads the symbol's item ID through a SymbolProperty bound to the tracked drawing and copies
    ''' it onto the model item with the same handle value. If the symbol is not yet in the model,
    ''' nothing changes.
    ''' </summary>
    Friend Shared Sub SaveItemIdOnDoubleClick(symbolId As ObjectId)
        Try
            Dim SymbolProp As New SymbolProperty(ActiveDWGDocument)
            Dim ItemID As String = SymbolProp.GetItemID(symbolId)
            Dim oItem As Object = ActiveHydrawSystem.GetItembyID(symbolId.Handle.Value) ' This is to check if the item has already been added to the Hydraw System
            If oItem IsNot Nothing Then
                ' oItem is typed Object, so Symbol.ItemID.Value is resolved late at run time. A
                ' member mismatch raises an exception, which the Catch swallows.
                oItem.Symbol.ItemID.Value = ItemID
            End If
            SymbolProp = Nothing
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Gets the updated HyDraw System from Object Manager
    ''' </summary>
    ''' <param name="acDoc">The document.</param>
    ''' <returns>HyDrawSystem.</returns>
    Public Shared Function GetUpdatedHyDrwSystemFromObjectsManager(acDoc As Document) As HyDSystem
        ' Dictionary.Item throws KeyNotFoundException when no model exists for the document's
        ' window handle.
        Return HyDSystemCol.Item(acDoc.Window.Handle)
    End Function

    Public Shared Sub Test()
        TestMethod()
    End Sub

    ''' <summary>
    ''' Decodes each byte as 7-bit ASCII. For example, {72, 105} gives "Hi", and .NET's
    ''' ASCIIEncoding turns bytes above 127 into "?".
    ''' </summary>
    Public Shared Function ByteArrayToStr(dBytes() As Byte) As String
        Dim ByteConv As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        ByteArrayToStr = ByteConv.GetString(dBytes)
    End Function

    ''' <summary>
    ''' Gets the entity from system entity handle.
    ''' </summary>
    ''' <param name="EntityHandleValue">The entity handle value.</param>
    ''' <returns>Entity.</returns>
    Private Function GetEntityFromHandle(EntityHandleValue As String) As Entity
        Dim lRetVal As Integer
        ' The string is read as a decimal number: "255" becomes handle 255, which is FF in hex.
        ' CLng runs outside the Try, so a non-numeric string throws to the caller. The False
        ' argument asks for an existing id without creating one.
        Dim hId As ObjectId = ActiveDWGDocument.Database.GetObjectId(False, New Handle(CLng(EntityHandleValue)), lRetVal)
        Dim acTrans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction()
        Using (acTrans)
            Try
                Dim oEnt As Entity = acTrans.GetObject(hId, OpenMode.ForRead)
                acTrans.Commit()
                Return oEnt
            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Classifies an already opened entity and adds it to the active model. A valid BlockReference
    ''' that is not a none-component symbol goes to port, envelope, connector or plain component,
    ''' tested in that order. A polyline goes to connection or envelope. Every other entity type is
    ''' ignored, and exceptions are swallowed.
    ''' </summary>
    Public Shared Sub ReadSymbolProperties(oEntity As Entity, SymbolProp As SymbolProperty, ConnectionPorp As ConnectionProperties)
        Try
            If TypeOf oEntity Is BlockReference Then 'Check for BlockReference
                If SymbolProp.IsValidSymbol(oEntity) Then 'Check if Valid Symbol
                    Dim ComponentType As String = SymbolProp.GetComponentType(oEntity)
                    If Not SymbolProp.IsNoneComponentSymbol(oEntity) Then
                        ' The comparison ignores case, so a component type of "Port" or "port"
                        ' also counts as a port.
                        If ComponentType.ToUpperInvariant = "PORT" Then 'Check if Port
                            AddPort(ActiveHydrawSystem, oEntity, SymbolProp)
                        ElseIf SymbolProp.IsEnvelope(oEntity) Then 'Check if Envelope
                            AddEnvelope(ActiveHydrawSystem, oEntity, SymbolProp)
                        ElseIf SymbolProp.IsHyDrawConnector(oEntity) Then 'Check if HyDraw Connector
                            AddConnection(ActiveHydrawSystem, oEntity, ConnectionPorp)
                        Else
                            AddComponent(ActiveHydrawSystem, oEntity, SymbolProp)
                        End If
                    End If
                End If
            ElseIf TypeOf oEntity Is Polyline Then 'If this is a polyline check if its a connection line or an envelope
                ' The connection-line test comes first, so a polyline that would also pass
                ' IsEnvelope is added as a connection.
                If ConnectionPorp.IsValidConnectionLine(oEntity) Then
                    AddConnection(ActiveHydrawSystem, oEntity, ConnectionPorp)
                Else
                    If SymbolProp.IsEnvelope(oEntity) Then 'Check if Envelope
                        AddEnvelope(ActiveHydrawSystem, oEntity, SymbolProp)
                    End If
                End If

            End If

        Catch ex As System.Exception
        End Try
    End Sub


    ''' <summary>
    ''' Reads the symbol properties.
    ''' </summary>
    ''' <param name="symbolId">The symbol identifier.</param>
    Public Sub ReadSymbolProperties(symbolId As ObjectId, SymbolProp As SymbolProperty, ConnectionPorp As ConnectionProperties)
        ' Opens the entity by id in its own transaction. Unlike the shared overload, there is no
        ' type check: any entity is tried as a valid symbol, then as a connection line, then as an
        ' envelope.
        Dim acTrans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction
        Using (acTrans)
            Try
                Dim oEntity As Entity = acTrans.GetObject(symbolId, OpenMode.ForWrite)

                If SymbolProp.IsValidSymbol(oEntity) Then 'Check if Valid Symbol
                    Dim ComponentType As String = SymbolProp.GetComponentType(oEntity)
                    If Not SymbolProp.IsNoneComponentSymbol(oEntity) Then
                        If ComponentType.ToUpperInvariant = "PORT" Then 'Check if Port
                            AddPort(ActiveHydrawSystem, oEntity, SymbolProp)
                        ElseIf SymbolProp.IsEnvelope(oEntity) Then 'Check if Envelope
                            AddEnvelope(ActiveHydrawSystem, oEntity, SymbolProp)
                        ElseIf SymbolProp.IsHyDrawConnector(oEntity) Then 'Check if HyDraw Connector
                            AddConnection(ActiveHydrawSystem, oEntity, ConnectionPorp)
                        Else
                            AddComponent(ActiveHydrawSystem, oEntity, SymbolProp)
                        End If
                    End If
                ElseIf ConnectionPorp.IsValidConnectionLine(oEntity) Then
                    AddConnection(ActiveHydrawSystem, oEntity, ConnectionPorp)
                Else
                    If SymbolProp.IsEnvelope(oEntity) Then 'Check if Envelope
                        AddEnvelope(ActiveHydrawSystem, oEntity, SymbolProp)
                    End If
                End If


                ' Commit happens only after the Add call returns. An exception anywhere above
                ' aborts the transaction, and the Catch hides it from the caller.
                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try

        End Using
    End Sub

    ''' <summary>
    ''' Reads the child entities.
    ''' </summary>
    ''' <param name="oEnt">The o ent.</param>
    ''' <param name="acTrans">The ac trans.</param>
    ''' <param name="SymbolProp">The symbol property.</param>
    Private Sub ReadChildEntities(oEnt As Entity, acTrans As Transaction, SymbolProp As SymbolProperty)
        ' Runs only for entities that IsValidSubSystem accepts, which are then treated as
        ' BlockReferences. It walks every entity in the referenced block definition, opening each
        ' for write in the caller's transaction, so the caller must keep that transaction open.
        If SymbolProp.IsValidSubSystem(oEnt) Then
            Dim oBlkRef As BlockReference = oEnt
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(oBlkRef.BlockTableRecord, OpenMode.ForWrite)
            Dim acBlkEnt As Entity
            Dim oBlkEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            While oBlkEnum.MoveNext
                acBlkEnt = acTrans.GetObject(oBlkEnum.Current, OpenMode.ForWrite)
                If TypeOf acBlkEnt Is BlockReference Then
                    Dim oBlkRef2 As BlockReference = acBlkEnt
                End If
            End While
        End If

    End Sub

End Class
