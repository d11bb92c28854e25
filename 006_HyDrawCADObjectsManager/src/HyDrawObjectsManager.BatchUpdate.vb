Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_Connections
Imports HyDrawSystem



Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication

    ''' <summary>
    ''' Discards every system-level accessory and re-reads them from the drawing, then notifies
    ''' listeners. It uses the stored ActiveDWGDocument as it stands, rather than fetching the MDI
    ''' active document first as the other update methods do.
    ''' </summary>
    Public Shared Sub UpdateSystsemAccessories()
        Dim oSymbolProperty As SymbolProperty = New SymbolProperty(ActiveDWGDocument)

        ActiveHydrawSystem.Accessories.RemoveAll()
        oSymbolProperty.ReadSystemAccessory(ActiveHydrawSystem)
        RaiseEvent ActiveHyDrawSystemUpdated(Nothing, ActiveDWGDocument)

    End Sub

    Public Shared Sub UpdateActiveHyDrawSystem(ByVal SymbolIDCollection As ObjectIdCollection, ByVal IsSystemAccessoriesUpdated As Boolean)
        ' Refresh the stored document first so that the helper objects and the transaction below
        ' all work on the drawing the user currently has active.
        ActiveDWGDocument = Application.DocumentManager.MdiActiveDocument
        Dim oSymbolProperty As SymbolProperty = New SymbolProperty(ActiveDWGDocument)
        ' Accessories are rebuilt by clearing and re-reading rather than by merging, so a removed
        ' accessory cannot linger in the model.
        If IsSystemAccessoriesUpdated = True Then
            ActiveHydrawSystem.Accessories.RemoveAll()
            oSymbolProperty.ReadSystemAccessory(ActiveHydrawSystem)
            RaiseEvent ActiveHyDrawSystemUpdated(Nothing, ActiveDWGDocument)
        End If

        ' With an empty batch the method returns here. The accessory event above may already have
        ' fired, but the final update event does not.
        If SymbolIDCollection.Count = 0 Then Exit Sub
        Dim oConnectionProperties As ConnectionProperties = New ConnectionProperties(ActiveDWGDocument)

        Using oTransaction As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction
            Try
                For Each SymbolID As ObjectId In SymbolIDCollection
                    ' The model is created lazily on the first entity if it does not exist yet.
                    If ActiveHydrawSystem Is Nothing Then Call IntialiseObjectManager()
                    ' Removing the old item by handle first makes a re-read replace the item
                    ' instead of adding a duplicate. For example, editing one valve twice still
                    ' leaves one component with that handle.
                    If ActiveHydrawSystem.GetItembyID(SymbolID.Handle.Value) IsNot Nothing Then ActiveHydrawSystem.RemoveItembyID(SymbolID.Handle.Value)

                    Dim oCompEntity As Entity = DirectCast(oTransaction.GetObject(SymbolID, OpenMode.ForRead), Entity)
                    ' VB And binds tighter than Or and neither short-circuits. The test therefore
                    ' means: the entity's owner is model space (compared case-insensitively) and
                    ' refedit is off, or refedit is on in any space. A block-definition entity
                    ' outside refedit is skipped.
                    If oCompEntity.BlockName.ToUpperInvariant = "*Model_Space".ToUpperInvariant And oSymbolProperty.IsRefEditMode(ActiveDWGDocument) = False Or oSymbolProperty.IsRefEditMode(ActiveDWGDocument) = True Then
                        If oSymbolProperty.IsValidSymbol(oCompEntity) Then
                            ActiveSystemUpdated = True
                            ' Classification order matters: the "PORT" type string wins first,
                            ' then envelope, connector and "HOSE", and anything else is treated as
                            ' an ordinary component.
                            Dim CompType As String = oSymbolProperty.GetComponentType(oCompEntity)
                            ' Valid symbols flagged as non-component symbols are skipped entirely
                            ' and never reach any collection.
                            If oSymbolProperty.IsNoneComponentSymbol(oCompEntity) = False Then
                                If CompType.ToUpperInvariant = "PORT" Then
                                    Dim oPort As Port = New HyDrawSystem.Port
                                    oSymbolProperty.ReadData(oCompEntity, oPort)
                                    If oPort IsNot Nothing Then
                                        ActiveHydrawSystem.Ports.Add(oPort)
                                        UpdateforObjectManager(SymbolID, oPort)
                                    End If
                                ElseIf oSymbolProperty.IsEnvelope(oCompEntity) = True Then
                                    Dim oEnvelope As Envelope = New HyDrawSystem.Envelope
                                    oSymbolProperty.ReadData(oCompEntity, oEnvelope)
                                    If oEnvelope IsNot Nothing Then
                                        ActiveHydrawSystem.Envelopes.Add(oEnvelope)
                                        UpdateforObjectManager(SymbolID, oEnvelope)
                                    End If
                                ElseIf oSymbolProperty.IsHyDrawConnector(oCompEntity) = True Then
                                    Dim oConnection As Connection = New HyDrawSystem.Connection
                                    Call oConnectionProperties.ReadData(oCompEntity, oConnection)
                                    If oConnection IsNot Nothing Then
                                        ActiveHydrawSystem.Connections.Add(oConnection)
                                        UpdateforObjectManager_Connection(SymbolID, oConnection)
                                    End If
                                ElseIf CompType.ToUpperInvariant = "HOSE" Then
                                    ' Hoses share the Components collection with ordinary parts;
                                    ' only the table refresh differs, going to the hose list
                                    ' instead of the parts list.
                                    Dim oComponent As Component = New Component
                                    oSymbolProperty.ReadData(oCompEntity, oComponent)
                                    If oComponent IsNot Nothing Then
                                        ActiveHydrawSystem.Components.Add(oComponent)
                                        UpdateforObjectManager_Hose(SymbolID, oComponent)
                                    End If

                                Else
                                    Dim oComponent As Component = New Component
                                    oSymbolProperty.ReadData(oCompEntity, oComponent)
                                    If oComponent IsNot Nothing Then
                                        ActiveHydrawSystem.Components.Add(oComponent)
                                        UpdateforObjectManager(SymbolID, oComponent)
                                    End If
                                End If
                            End If
                        ElseIf oConnectionProperties.IsValidConnectionLine(oCompEntity) = True Then
                            Dim oConnection As Connection = New HyDrawSystem.Connection
                            Call oConnectionProperties.ReadData(oCompEntity, oConnection)
                            If oConnection IsNot Nothing Then
                                ActiveHydrawSystem.Connections.Add(oConnection)
                                UpdateforObjectManager_Connection(SymbolID, oConnection)
                            End If
                        ElseIf oSymbolProperty.IsEnvelope(oCompEntity) = True Then
                            Dim oEnvelope As Envelope = New HyDrawSystem.Envelope
                            oSymbolProperty.ReadData(oCompEntity, oEnvelope)
                            If oEnvelope IsNot Nothing Then
                                ActiveHydrawSystem.Envelopes.Add(oEnvelope)
                                UpdateforObjectManager(SymbolID, oEnvelope)
                            End If
                        End If

                    End If
                Next
                ' The commit happens only if every entity in the batch was processed.
                oTransaction.Commit()
            Catch ex As Exception
                ' Any exception aborts the transaction and ends the method, so the update event below
                ' is not raised. Items already added to the in-memory model stay there.
                oTransaction.Abort()
                Exit Sub
            End Try
        End Using
        oConnectionProperties = Nothing
        oSymbolProperty = Nothing
        ' The event always carries Nothing as the sender and the active document as the argument.
        RaiseEvent ActiveHyDrawSystemUpdated(Nothing, ActiveDWGDocument)
    End Sub

    ''' <summary>
    ''' Same classification and model rebuild as UpdateActiveHyDrawSystem, but no list table is
    ''' refreshed and system accessories are not re-read. It has no HOSE branch, so hoses fall to
    ''' the final Else and still land in Components.
    ''' </summary>
    Public Shared Sub UpdateActiveHyDrawSystemIgnorePartsList(ByVal SymbolIDCollection As ObjectIdCollection)
        ActiveDWGDocument = Application.DocumentManager.MdiActiveDocument
        Dim oSymbolProperty As SymbolProperty = New SymbolProperty(ActiveDWGDocument)

        ' Unlike the main method, an empty batch here returns before any event is raised.
        If SymbolIDCollection.Count = 0 Then Exit Sub
        Dim oConnectionProperties As ConnectionProperties = New ConnectionProperties(ActiveDWGDocument)

        Using oTransaction As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction
            Try
                For Each SymbolID As ObjectId In SymbolIDCollection
                    If ActiveHydrawSystem Is Nothing Then Call IntialiseObjectManager()
                    If ActiveHydrawSystem.GetItembyID(SymbolID.Handle.Value) IsNot Nothing Then ActiveHydrawSystem.RemoveItembyID(SymbolID.Handle.Value)

                    Dim oCompEntity As Entity = DirectCast(oTransaction.GetObject(SymbolID, OpenMode.ForRead), Entity)
                    ' Same model-space/refedit test as in UpdateActiveHyDrawSystem: model-space
                    ' entities outside refedit, or any entity while refedit is on.
                    If oCompEntity.BlockName.ToUpperInvariant = "*Model_Space".ToUpperInvariant And oSymbolProperty.IsRefEditMode(ActiveDWGDocument) = False Or oSymbolProperty.IsRefEditMode(ActiveDWGDocument) = True Then
                        If oSymbolProperty.IsValidSymbol(oCompEntity) Then
                            ActiveSystemUpdated = True
                            Dim CompType As String = oSymbolProperty.GetComponentType(oCompEntity)
                            If oSymbolProperty.IsNoneComponentSymbol(oCompEntity) = False Then
                                If CompType.ToUpperInvariant = "PORT" Then
                                    Dim oPort As Port = New HyDrawSystem.Port
                                    oSymbolProperty.ReadData(oCompEntity, oPort)
                                    If oPort IsNot Nothing Then
                                        ActiveHydrawSystem.Ports.Add(oPort)
                                    End If
                                ElseIf oSymbolProperty.IsEnvelope(oCompEntity) = True Then
                                    Dim oEnvelope As Envelope = New HyDrawSystem.Envelope
                                    oSymbolProperty.ReadData(oCompEntity, oEnvelope)
                                    If oEnvelope IsNot Nothing Then
                                        ActiveHydrawSystem.Envelopes.Add(oEnvelope)
                                    End If
                                ElseIf oSymbolProperty.IsHyDrawConnector(oCompEntity) = True Then
                                    Dim oConnection As Connection = New HyDrawSystem.Connection
                                    Call oConnectionProperties.ReadData(oCompEntity, oConnection)
                                    If oConnection IsNot Nothing Then
                                        ActiveHydrawSystem.Connections.Add(oConnection)
                                    End If
                                Else
                                    Dim oComponent As Component = New Component
                                    oSymbolProperty.ReadData(oCompEntity, oComponent)
                                    If oComponent IsNot Nothing Then
                                        ActiveHydrawSystem.Components.Add(oComponent)
                                    End If
                                End If
                            End If
                        ElseIf oConnectionProperties.IsValidConnectionLine(oCompEntity) = True Then
                            Dim oConnection As Connection = New HyDrawSystem.Connection
                            Call oConnectionProperties.ReadData(oCompEntity, oConnection)
                            If oConnection IsNot Nothing Then
                                ActiveHydrawSystem.Connections.Add(oConnection)
                            End If
                        ElseIf oSymbolProperty.IsEnvelope(oCompEntity) = True Then
                            Dim oEnvelope As Envelope = New HyDrawSystem.Envelope
                            oSymbolProperty.ReadData(oCompEntity, oEnvelope)
                            If oEnvelope IsNot Nothing Then
                                ActiveHydrawSystem.Envelopes.Add(oEnvelope)
                            End If
                        End If
                    End If

                Next
                ' Commits only when the whole batch was read without an exception.
                oTransaction.Commit()
            Catch ex As Exception
                ' An aborted transaction does not undo the model additions made before the
                ' failure.
                oTransaction.Abort()
                Exit Sub
            End Try
        End Using
        oConnectionProperties = Nothing
        oSymbolProperty = Nothing
        RaiseEvent ActiveHyDrawSystemUpdated(Nothing, ActiveDWGDocument)
    End Sub

    ''' <summary>
    ''' Writes one parts-list row per property for a component or envelope, keyed by the entity
    ''' handle. HydrwComp is late-bound, so ModelData, DesignData and Accessories are resolved at
    ''' run time on whatever object is passed.
    ''' </summary>
    Private Shared Sub UpdateforObjectManager(ByVal SymbolID As ObjectId, ByVal HydrwComp As Object)
        If IspartListTableAvailable() Then
            ' Ports contribute no "Comp" rows of their own, but their accessories are still
            ' written below.
            If TypeOf (HydrwComp) Is Port = False Then

                For Each prop As PropertySpec In HydrwComp.ModelData
                    UpdatePartListTable(SymbolID.Handle.Value, prop, "Comp")
                Next
                For Each DesignDataprop As PropertySpec In HydrwComp.DesignData()
                    UpdatePartListTable(SymbolID.Handle.Value, DesignDataprop, "Comp")
                Next
            End If


            ' Accessory rows are tagged with the accessory's NameID instead of "Comp", so each
            ' accessory gets its own entries under the same handle.
            If HydrwComp.Accessories.Count > 0 Then
                For Each accessory As Accessory In HydrwComp.Accessories
                    For Each prop As PropertySpec In accessory.ModelData
                        UpdatePartListTable(SymbolID.Handle.Value, prop, accessory.NameID)
                    Next
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Wraps the single ID in a one-item collection so the batch-based connector table updater can
    ''' be reused for one connection.
    ''' </summary>
    Public Shared Sub UpdateforObjectManager_Connection(ByVal SymbolID As ObjectId, ByVal HydrwComp As Object)
        If IsConnectorListTableAvailable() Then
            Dim ConnectorIDCollection As ObjectIdCollection = New ObjectIdCollection
            ConnectorIDCollection.Add(SymbolID)
            UpdateConnectorListTableForComps(ConnectorIDCollection)
        End If

    End Sub

    ''' <summary>
    ''' Fills the hose list table with the hose's model and design properties under the "Comp" tag,
    ''' but only when that table exists in the drawing.
    ''' </summary>
    Private Shared Sub UpdateforObjectManager_Hose(ByVal SymbolID As ObjectId, ByVal HydrwComp As Object)
        If IsHoseListTableAvailable() = True Then
            If TypeOf (HydrwComp) Is Port = False Then
                For Each prop As PropertySpec In HydrwComp.ModelData
                    UpdateHoseListTable(SymbolID.Handle.Value, prop, "Comp")
                Next
                For Each DesignDataprop As PropertySpec In HydrwComp.DesignData()
                    UpdateHoseListTable(SymbolID.Handle.Value, DesignDataprop, "Comp")
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs only when the port list table exists and the object is a Port. It sends each model and
    ''' design property under the "Comp" tag to UpdatePortListTable.
    ''' </summary>
    Private Shared Sub UpdateforObjectManager_Port(ByVal SymbolID As ObjectId, ByVal HydrwComp As Object)
        If IsPortListTableAvailable() = True Then
            If TypeOf (HydrwComp) Is Port = True Then
                For Each prop As PropertySpec In HydrwComp.ModelData
                    UpdatePortListTable(SymbolID.Handle.Value, prop, "Comp")
                Next
                For Each DesignDataprop As PropertySpec In HydrwComp.DesignData()
                    UpdatePortListTable(SymbolID.Handle.Value, DesignDataprop, "Comp")
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Maps a balloon-type name to its Settings enum by delegating entirely to CUtility.
    ''' </summary>
    Private Function GetBalloonTypeIndex(ByVal BalloonTypeString As String) As Settings.EnumBalloonType
        Return CUtility.GetBalloonTypeIndex(BalloonTypeString)
    End Function
    ''' <summary>
    ''' Settings are read once from the active document and shared by both table passes. The whole
    ''' refresh is skipped when the drawing has no parts list table.
    ''' </summary>
    Public Shared Sub UpdatePartListTableforActiveSystem(ByVal SymbolIDCollection As ObjectIdCollection, ByVal IsSystemAccessoriesUpdated As Boolean)
        If IspartListTableAvailable() = False Then Exit Sub

        Dim oDocument As Document = Application.DocumentManager.MdiActiveDocument
        Dim oSymbolProperty As SymbolProperty = New SymbolProperty(oDocument)
        Dim oSettings As Settings = CUtility.ReadData(oDocument)
        Call UpdatePartListTableForComps(SymbolIDCollection, oSettings, oSymbolProperty)
        ' System-level accessory rows are redrawn only when the caller says accessories changed
        ' and at least one accessory exists. An emptied accessory list therefore triggers no
        ' system pass.
        If IsSystemAccessoriesUpdated = True Then
            If ActiveHydrawSystem.Accessories.Count > 0 Then
                Call UpdatePartListTableForSystem(oSettings, oSymbolProperty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hose-table counterpart of the parts refresh. It returns at once when no hose list table
    ''' exists, and the accessory flag plays no part in the work.
    ''' </summary>
    Public Shared Sub UpdateHoseListTableforActiveSystem(ByVal SymbolIDCollection As ObjectIdCollection, ByVal IsSystemAccessoriesUpdated As Boolean)
        If IsHoseListTableAvailable() = False Then Exit Sub

        Dim oDocument As Document = Application.DocumentManager.MdiActiveDocument
        Dim oSymbolProperty As SymbolProperty = New SymbolProperty(oDocument)
        Dim oSettings As Settings = CUtility.ReadData(oDocument)
        Call UpdateHoseListTableForComps(SymbolIDCollection, oSettings, oSymbolProperty)
    End Sub

    ''' <summary>
    ''' Port-table counterpart of the parts refresh. It returns at once when no port list table
    ''' exists, and only the component batch is processed.
    ''' </summary>
    Public Shared Sub UpdatePortsListTableforActiveSystem(ByVal SymbolIDCollection As ObjectIdCollection, ByVal IsSystemAccessoriesUpdated As Boolean)
        If IsPortListTableAvailable() = False Then Exit Sub

        Dim oDocument As Document = Application.DocumentManager.MdiActiveDocument
        Dim oSymbolProperty As SymbolProperty = New SymbolProperty(oDocument)
        Dim oSettings As Settings = CUtility.ReadData(oDocument)
        Call UpdatePortsListTableForComps(SymbolIDCollection, oSettings, oSymbolProperty)
    End Sub

    ''' <summary>
    ''' Returns the model object for an entity handle. When the model has no such item, it builds a
    ''' fresh object from the drawing instead.
    ''' </summary>
    Private Shared Function GetCompObject(ByVal symbolid As ObjectId, ByVal oSymbolProperty As SymbolProperty) As Object
        ' An item already in the model is returned as it is, without re-reading the drawing.
        Dim oHydrawComp As Object = ActiveHydrawSystem.GetItembyID(symbolid.Handle.Value.ToString)
        If oHydrawComp Is Nothing Then
            ' Block references ("INSERT") become a Port or a Component depending on the
            ' port-symbol check.
            If symbolid.ObjectClass.DxfName.ToUpper.Equals("INSERT") Then
                If oSymbolProperty.IsPortSymbol(symbolid) Then
                    oHydrawComp = New HyDrawSystem.Port
                Else
                    oHydrawComp = New HyDrawSystem.Component
                End If
            ElseIf symbolid.ObjectClass.DxfName.ToUpper.Equals("LWPOLYLINE") Then
                If oSymbolProperty.IsEnvelope(symbolid) Then
                    oHydrawComp = New HyDrawSystem.Envelope
                End If
            End If
            ' Data is read only into a newly built object. A Nothing result skips the read and is
            ' returned to the caller unchanged.
            If oHydrawComp IsNot Nothing Then oSymbolProperty.ReadData(symbolid, oHydrawComp)
        End If
        Return oHydrawComp
    End Function
End Class
