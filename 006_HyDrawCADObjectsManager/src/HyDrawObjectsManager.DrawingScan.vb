Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_Connections
Imports HyDrawSystem
Imports VestLocalization

Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication



#Region "EserialiseData"

    ''' <summary>
    ''' Both scans and all change handlers use this document. Within this file it is only assigned
    ''' when it is Nothing, so an already set document is kept.
    ''' </summary>
    Private Shared Property ActiveDWGDocument As Document


    ''' <summary>
    ''' Builds an empty Connection and lets ConnectionProperties.ReadData fill it from the entity's
    ''' data. The connection is added to the system's list only if the variable still refers to an
    ''' object after ReadData.
    ''' </summary>
    Private Shared Sub AddConnection(ByRef HydrawSystem As HyDSystem, oEntity As Entity, ConnectionPorp As HyDrawCAD_Connections.ConnectionProperties)


        Dim Coon As New Connection
        ConnectionPorp.ReadData(oEntity, Coon)
        If Not Coon Is Nothing Then
            HydrawSystem.Connections.Add(Coon)
            Coon = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as AddConnection, for ports. SymbolProperty.ReadData fills a fresh Port, which
    ''' is appended to HydrawSystem.Ports if it is still set afterwards.
    ''' </summary>
    Private Shared Sub AddPort(ByRef HydrawSystem As HyDSystem, oEntity As Entity, SymbolProp As SymbolProperty)

        Dim Port As New Port
        SymbolProp.ReadData(oEntity, Port)
        If Not Port Is Nothing Then
            HydrawSystem.Ports.Add(Port)
            Port = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Same pattern for envelopes, appended to HydrawSystem.Envelopes.
    ''' </summary>
    Private Shared Sub AddEnvelope(ByRef HydrawSystem As HyDSystem, oEntity As Entity, SymbolProp As SymbolProperty)

        Dim Env As New Envelope
        SymbolProp.ReadData(oEntity, Env)
        If Not Env Is Nothing Then
            HydrawSystem.Envelopes.Add(Env)
            Env = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Same pattern for components, appended to HydrawSystem.Components.
    ''' </summary>
    Private Shared Sub AddComponent(ByRef HydrawSystem As HyDSystem, oEntity As Entity, SymbolProp As SymbolProperty)

        Dim Comp As New Component
        SymbolProp.ReadData(oEntity, Comp)
        If Not Comp Is Nothing Then
            HydrawSystem.Components.Add(Comp)
            Comp = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Turns a handle given as text into an ObjectId in the active drawing. CLng reads the text as
    ''' a number, so "255" becomes handle value 255. The False argument asks the database not to
    ''' create an ID when the handle is absent.
    ''' </summary>
    Private Function GetObjectIDFromHandle(EntityHandleValue As String) As ObjectId
        Dim oDwgDB As Database

        Dim ErrorStatus As Integer
        Dim ObjectIDItem As ObjectId
        Try

            ' Any exception, such as text that CLng cannot convert, is caught below. The function
            ' then returns Nothing, which for the ObjectId structure is its default value.
            ObjectIDItem = ActiveDWGDocument.Database.GetObjectId(False, New Handle(CLng(EntityHandleValue)), ErrorStatus)

            Return ObjectIDItem

        Catch ex As System.Exception
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the system model for the active drawing from scratch. It makes two selection passes
    ''' over the whole drawing, first tagged symbols and then tagged envelopes, and passes every
    ''' entity found to ReadSymbolProperties. After both passes it reads system accessories, then
    ''' stores the result under the drawing's window handle.
    ''' </summary>
    Friend Sub PopulateObjectManager()
        If ActiveDWGDocument Is Nothing Then
            ActiveDWGDocument = Core.Application.DocumentManager.MdiActiveDocument
        End If

        ' Both readers are bound to the same document and are shared by every entity in both
        ' passes.
        Dim oSymbolProperty As New SymbolProperty(ActiveDWGDocument)
        Dim oConnectionsProperty As New HyDrawCAD_Connections.ConnectionProperties(ActiveDWGDocument)
        Using oTrans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction
            Try
                Dim Filter(0) As TypedValue
                Dim Selfilter As SelectionFilter

                With ActiveDWGDocument

                    With .Database
                        Dim acEd As Editor

                        acEd = ActiveDWGDocument.Editor
                        ' Group code 1001 in a selection filter matches entities whose extended
                        ' data is registered under the given application name. Here that name is
                        ' VESTHyDraw.
                        Filter.SetValue(New TypedValue(1001, "VESTHyDraw"), 0)
                        Selfilter = New SelectionFilter(Filter)
                        ' A new model starts every scan, so entities erased since the last scan
                        ' drop out. The WithEvents assignment also moves the event handlers onto
                        ' this model.
                        ActiveHydrawSystem = New HyDSystem

                        ' Open the Block table record Model space for read
                        Dim acBlkTblRec As BlockTableRecord
                        Dim acBlkTabl As BlockTable = TryCast(oTrans.GetObject(.BlockTableId, OpenMode.ForRead), BlockTable)
                        ' Model space is opened ForRead only to learn its ObjectId for the
                        ' per-window map.
                        acBlkTblRec = TryCast(oTrans.GetObject(acBlkTabl(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                        Dim oObjIds() As ObjectId
                        Dim oEntity As Entity
                        'add current doc modelspace id to the id list 
                        If Not ModelSpaceObjectIDs.ContainsKey(ActiveDWGDocument.Window.Handle) Then
                            ModelSpaceObjectIDs.Add(ActiveDWGDocument.Window.Handle, acBlkTblRec.ObjectId)
                        End If

                        ' SelectAll searches the whole drawing without prompting the user. The
                        ' Nothing check below skips the loop when no selection set comes back.
                        Dim acSSPrompt As PromptSelectionResult = acEd.SelectAll(Selfilter)

                        Dim acSSet As SelectionSet = acSSPrompt.Value

                        ' Check the status of the prompt result
                        If acSSPrompt.Status = PromptStatus.OK Then
                            ' If the prompt result was OK, get the selection set
                            acSSet = acSSPrompt.Value
                        End If
                        ' If the selection set is not nothing, add the data to the current table
                        If Not (acSSet Is Nothing) Then

                            Dim idArray() As ObjectId = acSSet.GetObjectIds()
                            For Each objID As ObjectId In idArray
                                ' Entities are opened ForRead inside the scan transaction, so
                                ' reading their data never changes the drawing.
                                oEntity = oTrans.GetObject(objID, OpenMode.ForRead)
                                ReadSymbolProperties(oEntity, oSymbolProperty, oConnectionsProperty)
                            Next
                        End If

                        Dim Envfilter(0) As TypedValue
                        ' The second pass uses the separate VESTHyDrawEnv application name.
                        ' Envelopes are therefore read after all symbols carrying the first tag.
                        Envfilter.SetValue(New TypedValue(1001, "VESTHyDrawEnv"), 0)


                        Selfilter = New SelectionFilter(Envfilter)
                        acSSPrompt = acEd.SelectAll(Selfilter)

                        acSSet = acSSPrompt.Value

                        ' Check the status of the prompt result
                        If acSSPrompt.Status = PromptStatus.OK Then
                            ' If the prompt result was OK, get the selection set
                            acSSet = acSSPrompt.Value
                        End If


                        Dim time As TimeSpan = Now.TimeOfDay
                        ' If the selection set is not nothing, add the data to the current table
                        If Not (acSSet Is Nothing) Then

                            Dim idArray() As ObjectId = acSSet.GetObjectIds()
                            For Each objID As ObjectId In idArray
                                oEntity = oTrans.GetObject(objID, OpenMode.ForRead)
                                ReadSymbolProperties(oEntity, oSymbolProperty, oConnectionsProperty)
                            Next
                        End If

                        ' This runs only after both passes, so it sees the system as filled by
                        ' every symbol and envelope read above.
                        oSymbolProperty.ReadSystemAccessory(ActiveHydrawSystem)
                    End With

                End With

                ' Committing closes the read-only transaction; nothing in the scan writes to the
                ' database.
                oTrans.Commit()

            Catch ex As System.Exception
                ' Any exception during the scan aborts the transaction. Execution then continues
                ' below, so whatever was already added to ActiveHydrawSystem is still stored for
                ' this window.
                oTrans.Abort()

            End Try
        End Using
        oConnectionsProperty = Nothing
        ' Removing before adding is required because Dictionary.Add throws when the key already
        ' exists. A rescan of the same window would otherwise fail here.
        If HyDSystemCol.ContainsKey(ActiveDWGDocument.Window.Handle) Then
            HyDSystemCol.Remove(ActiveDWGDocument.Window.Handle)
        End If
        HyDSystemCol.Add(ActiveDWGDocument.Window.Handle, ActiveHydrawSystem)
    End Sub

    ''' <summary>
    ''' Shared copy of PopulateObjectManager with the same two passes, accessory read and storage,
    ''' callable without an object manager instance. Both leave the same shared state behind, so a
    ''' change to the scan has to be made in both.
    ''' </summary>
    Public Shared Sub IntialiseObjectManager()
        If ActiveDWGDocument Is Nothing Then
            ActiveDWGDocument = Core.Application.DocumentManager.MdiActiveDocument
        End If

        Dim oSymbolProperty As New SymbolProperty(ActiveDWGDocument)
        Dim oConnectionsProperty As New HyDrawCAD_Connections.ConnectionProperties(ActiveDWGDocument)
        Using oTrans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction
            Try
                Dim Filter(0) As TypedValue
                Dim Selfilter As SelectionFilter

                With ActiveDWGDocument

                    With .Database
                        Dim acEd As Editor

                        acEd = ActiveDWGDocument.Editor
                        ' The same VESTHyDraw application-name filter as the instance scan.
                        Filter.SetValue(New TypedValue(1001, "VESTHyDraw"), 0)
                        Selfilter = New SelectionFilter(Filter)
                        ActiveHydrawSystem = New HyDSystem

                        ' Open the Block table record Model space for read
                        Dim acBlkTblRec As BlockTableRecord
                        Dim acBlkTabl As BlockTable = TryCast(oTrans.GetObject(.BlockTableId, OpenMode.ForRead), BlockTable)
                        acBlkTblRec = TryCast(oTrans.GetObject(acBlkTabl(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                        Dim oObjIds() As ObjectId
                        Dim oEntity As Entity
                        'add current doc modelspace id to the id list 
                        If Not ModelSpaceObjectIDs.ContainsKey(ActiveDWGDocument.Window.Handle) Then
                            ModelSpaceObjectIDs.Add(ActiveDWGDocument.Window.Handle, acBlkTblRec.ObjectId)
                        End If

                        ' The same whole-drawing selection; a missing result set skips the loop.
                        Dim acSSPrompt As PromptSelectionResult = acEd.SelectAll(Selfilter)

                        Dim acSSet As SelectionSet = acSSPrompt.Value

                        ' Check the status of the prompt result
                        If acSSPrompt.Status = PromptStatus.OK Then
                            ' If the prompt result was OK, get the selection set
                            acSSet = acSSPrompt.Value
                        End If
                        ' If the selection set is not nothing, add the data to the current table
                        If Not (acSSet Is Nothing) Then

                            Dim idArray() As ObjectId = acSSet.GetObjectIds()
                            For Each objID As ObjectId In idArray
                                oEntity = oTrans.GetObject(objID, OpenMode.ForRead)
                                ReadSymbolProperties(oEntity, oSymbolProperty, oConnectionsProperty)
                            Next
                        End If

                        Dim Envfilter(0) As TypedValue
                        ' The same second pass for entities tagged VESTHyDrawEnv.
                        Envfilter.SetValue(New TypedValue(1001, "VESTHyDrawEnv"), 0)


                        Selfilter = New SelectionFilter(Envfilter)
                        acSSPrompt = acEd.SelectAll(Selfilter)

                        acSSet = acSSPrompt.Value

                        ' Check the status of the prompt result
                        If acSSPrompt.Status = PromptStatus.OK Then
                            ' If the prompt result was OK, get the selection set
                            acSSet = acSSPrompt.Value
                        End If


                        Dim time As TimeSpan = Now.TimeOfDay
                        ' If the selection set is not nothing, add the data to the current table
                        If Not (acSSet Is Nothing) Then

                            Dim idArray() As ObjectId = acSSet.GetObjectIds()
                            For Each objID As ObjectId In idArray
                                oEntity = oTrans.GetObject(objID, OpenMode.ForRead)
                                ReadSymbolProperties(oEntity, oSymbolProperty, oConnectionsProperty)
                            Next
                        End If

                        ' As in the instance scan, accessories are read only after both passes.
                        oSymbolProperty.ReadSystemAccessory(ActiveHydrawSystem)
                    End With

                End With

                oTrans.Commit()

            Catch ex As System.Exception
                ' As above, the partly built model is still stored after an abort.
                oTrans.Abort()

            End Try
        End Using
        oConnectionsProperty = Nothing
        If HyDSystemCol.ContainsKey(ActiveDWGDocument.Window.Handle) Then
            HyDSystemCol.Remove(ActiveDWGDocument.Window.Handle)
        End If
        ' Replaces any earlier model for this window with the one just built.
        HyDSystemCol.Add(ActiveDWGDocument.Window.Handle, ActiveHydrawSystem)

    End Sub

    Public Sub Log(str As String)

    End Sub

    ''' <summary>
    ''' Refreshes the part list when an accessory's item ID changes. The update is skipped while
    ''' ASSIGNITEMID, ASSIGNHOSEID or PASTECLIP is running. ToUpper makes the test case-insensitive:
    ''' "PasteClip" becomes "PASTECLIP" and is skipped. When no command is running, the name matches
    ''' none of them and the update runs.
    ''' </summary>
    Private Shared Sub oHydrwSystem_ObjectAccesryItemIDChanged(sender As Object, e As ObjectAccesryChangedEventArgs) Handles ActiveHydrawSystem.ObjectAccesryItemIDChanged
        Try
            If Not ActiveDWGDocument.CommandInProgress.ToUpper.Equals("ASSIGNITEMID") Then
                If Not ActiveDWGDocument.CommandInProgress.ToUpper.Equals("ASSIGNHOSEID") Then

                    If Not ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PASTECLIP") Then
                        ' The accessory's NameID is the third argument here, where the other
                        ' handlers pass "Comp". Any exception in this handler is caught and ends
                        ' it without an update.
                        UpdatePartListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, e.AccessryChanged.NameID)

                    End If
                End If
            End If
        Catch ex As System.Exception

        End Try


    End Sub
    ''' <summary>
    ''' Same part-list refresh for accessory model data. Here it is skipped during PURGEPROPS,
    ''' PURGEPRICE and PASTECLIP instead of the ID-assignment commands.
    ''' </summary>
    Private Shared Sub oHydrwSystem_ObjectAccesryModelDataChanged(sender As Object, e As ObjectAccesryChangedEventArgs) Handles ActiveHydrawSystem.ObjectAccesryModelDataChanged
        Try
            If Not ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PURGEPROPS") Then
                If Not ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PURGEPRICE") Then

                    If Not ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PASTECLIP") Then
                        UpdatePartListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, e.AccessryChanged.NameID)

                    End If
                End If
            End If
        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sends an assembly ID change to the matching list tables. It is skipped during ASSIGNITEMID
    ''' and PASTECLIP. Any exception, including one from the property lookup below, ends the handler
    ''' without updating any table.
    ''' </summary>
    Private Shared Sub oHydrwSystem_ObjectAssemblyIDChanged(sender As Object, e As ObjectPropertyChangedEventArgs) Handles ActiveHydrawSystem.ObjectAssemblyIDChanged
        Try
            If Not ActiveDWGDocument.CommandInProgress.ToUpper.Equals("ASSIGNITEMID") Then
                If Not ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PASTECLIP") Then


                    ' The first match wins. Ports go only to the port list. An object in the Hose
                    ' component group updates both the hose list and the part list. An object
                    ' whose ToString yields "HyDrawSystem.Connection" updates the connector list.
                    ' Everything else updates the part list.
                    If e.ObjectChanged.componenttype = "Port" Then
                        UpdatePortListTable(e.ObjectChanged.Symbol.shapeID, e.PropertyChanged, "Comp")

                    Else

                        ' The ComponentGroup lookup runs before the Connection test. A connection
                        ' therefore reaches the connector list only if this lookup completes
                        ' without an exception.
                        If e.ObjectChanged.InternalProperties.Item("ComponentGroup").Value = "Hose" Then
                            UpdateHoseListTable(e.ObjectChanged.Symbol.shapeID, e.PropertyChanged, "Comp")
                            UpdatePartListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, "Comp")
                        ElseIf e.ObjectChanged.ToString = "HyDrawSystem.Connection" Then
                            UpdateConnectorListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, "Comp")
                        Else

                            UpdatePartListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, "Comp")
                        End If
                    End If


                End If
            End If

        Catch ex As System.Exception

        End Try

    End Sub

    Private Shared Sub oHydrwSystem_ObjectBalloonTypeChanged(sender As Object, e As ObjectPropertyChangedEventArgs) Handles ActiveHydrawSystem.ObjectBalloonTypeChanged

    End Sub

    ''' <summary>
    ''' Routes design data changes exactly like assembly ID changes: port, hose plus part,
    ''' connector, or part list. The suppression set differs: PURGEPROPS, PURGEPRICE and PASTECLIP.
    ''' </summary>
    Private Shared Sub oHydrwSystem_ObjectDesignDataValeChanged(sender As Object, e As ObjectPropertyChangedEventArgs) Handles ActiveHydrawSystem.ObjectDesignDataValeChanged
        Try
            If Not ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PURGEPROPS") Then
                If Not ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PURGEPRICE") Then

                    If Not ActiveDWGDocument.CommandInProgress.ToUpper.Equals("PASTECLIP") Then

                        If e.ObjectChanged.componenttype = "Port" Then
                            UpdatePortListTable(e.ObjectChanged.Symbol.shapeID, e.PropertyChanged, "Comp")

                        Else

                            ' Hose objects update two tables in a fixed order, the hose list first
                            ' and then the part list.
                            If e.ObjectChanged.InternalProperties.Item("ComponentGroup").Value = "Hose" Then
                                UpdateHoseListTable(e.ObjectChanged.Symbol.shapeID, e.PropertyChanged, "Comp")
                                UpdatePartListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, "Comp")
                            ElseIf e.ObjectChanged.ToString = "HyDrawSystem.Connection" Then
                                UpdateConnectorListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, "Comp")
                            Else

                                UpdatePartListTable(e.ObjectChanged.Symbol.ShapeID, e.PropertyChanged, "Comp")
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As System.Exception

        End Try

    End Sub

    Private Shared Sub oHydrwSystem_ObjectDisplayStateChanged(sender As Object, e As ObjectDiaplayStateChangedEventArgs) Handles ActiveHydrawSystem.ObjectDisplayStateChanged

    End Sub


#End Region

End Class
