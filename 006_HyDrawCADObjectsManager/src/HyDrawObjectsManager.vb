Option Strict Off
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_InsertSymbol
Imports HyDrawSystem
Imports VestLocalization
Imports Acadapp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication

#Region "Variables"
    '' Handle Only New Symbol Which is inserted
    '' Return True means Continue For new Symbol
    '' False Indicates That Its not a New Symbol 
    '' And Have Been Handled by Other Command
    '' So Update System for This New Symbol Should not be Called
    Private Shared ActiveSystemUpdated As Boolean = False
    Public Shared FetchFromAccessory As Boolean = False
    ''' <summary>
    ''' Membership is tested with String.Contains on the pipe-joined list, so any substring
    ''' matches: "COPY", "UNDO" and "REDO" all match, and so does any shorter fragment of a
    ''' listed name.
    ''' </summary>
    Private Const CommandstoHandle As String = "COPY|PASTECLIP|GRIP_STRETCH|OFFSET|MIRROR|UNDO|REDO|INSERTSYMBOL|FINDNINSERTSYMBOL|HYDRAWINSERTORIFICEDISC|ENVELOPE|INSERTGAUGEPORT|INSERTSUBSYS|INSERTEXTPORT|INSERTFROMPARTSLIST|CONVERTTOHYDRAW|EXPLODE"
    ''' <summary>
    ''' The command-ended handler walks ModifiedObjects only when the ending command is a
    ''' substring of this list; ObjectModifiedHandler uses the same test against the document's
    ''' running command before it records anything.
    ''' </summary>
    Private Const CommandsToHandleModifiedItems As String = "ERASE|COPY|PASTECLIP|EATTEDIT|OFFSET|EDITPORTNAME|MATCHCONPROP|PARTSLIST|UPDATEFROMEXCEL|COPYPROPS|EDITSYMBOL|MIRROR|UNDO"
    ''' <summary>
    ''' Commands in this list mark their new symbols with isPasteClip False when they reach
    ''' AddNewItemsToActiveHyDrawSystem. Every other handled command passes True. For example,
    ''' INSERTSYMBOL gives False and COPY gives True. Names are matched whole, so the host's
    ''' INSERT (handled through CommandstoHandle) numbers its new symbols.
    ''' </summary>
    Private Const commandsWithItemID As String = "INSERTSYMBOL|FINDNINSERTSYMBOL|HYDRAWINSERTORIFICEDISC|ENVELOPE|INSERTGAUGEPORT|INSERTSUBSYS|INSERTEXTPORT|INSERTFROMPARTSLIST|CONVERTTOHYDRAW|"
    '' Handle only , If These commands are Active 
    '' No need to Handle These Commands In Object Event
    Private Const CommandsToExclude As String = "FINDNINSERTSYMBOL|EXPLODE|DELETESYMBOL|ROTATELEFT|ROTATERIGHT|FLIPVERTICAL|FLIPHORIZONTAL|MERGECONNECTIONS|ENVELOPE|PRESLINE|RESERVOIRLINE|SUCTLINE|CONTROLLINE|DRAINLINE|WORKINGLINE|LINE|HYDRAWINSERTJUMPINGREFERENCE|_REFCLOSE|CONVERTTOHYDRAW|INSERTSYMPORT|HYDRAWEDITPORTNAME|QSAVE|INSERTEXTPORT|CUSTOMLINE|PURGEPROPS|_SAVEAS|EXPORTPDF|EXPORTDWF|EXPORTDWT|EXPORTLAYOUT|EXPORT|BATCHPLOT|PUBLISH|SAVECHANGESPART"
    Private Const CommandsToHandlePartsList As String = "_ASSIGNITEMID|_ASSIGNHOSEID|_PASTECLIP|_GRIPSTRETCH|_DROPGEOM|_COPYPROPS|_UPDATEPROPS|_REFRESHPROPS|_PURGEPROPS|_PURGEPRICE|_UPDATEFROMEXCEL|_MIRROR|_DELETESYMBOL|_ERASE"
    ''' <summary>
    ''' A command matching this list has the five database object handlers detached at start and
    ''' reattached at end. Because the test is a substring test, "REFEDIT" and "REFCLOSE" also
    ''' match through "_REFEDIT" and "_REFCLOSE".
    ''' </summary>
    Private Const CommandsToExcludeForSlowness As String = "_REFEDIT|UPDATEPROPS|REFRESHPROPS|ADDNEWDISPPROPS|SHOWHIDEPROPS|_REFCLOSE|PURGEPROPS"
    ''' <summary>
    ''' Holds ids of block references, polylines, texts and the owners of edited attributes,
    ''' recorded during a handled command. It is read and then replaced with an empty collection
    ''' when the command ends. Unerased block references and polylines are added here too, so
    ''' they are revisited at command end.
    ''' </summary>
    Private ModifiedObjects As ObjectIdCollection
    Private Caption As String
    ''' <summary>
    ''' Symbols created during the current command. Each entry that is still alive at command
    ''' end (or at a cancelled COPY or GRIP_STRETCH) is added to the active system. The
    ''' collection is then reset. The modified handler skips these ids so a new symbol is never
    ''' also treated as modified.
    ''' </summary>
    Private NewSymbols As ObjectIdCollection
    ''' <summary>
    ''' Each new symbol is removed from here as soon as it has been added to the active system.
    ''' The collection is reset together with NewSymbols at every command end or handled cancel.
    ''' </summary>
    Private SymbolsToProcessForItemID As ObjectIdCollection
    ''' <summary>
    ''' One system model per open drawing, keyed by the drawing window's handle. The entry is
    ''' looked up when a drawing becomes current or a block edit closes, and removed when the
    ''' active drawing is destroyed.
    ''' </summary>
    Public Shared HyDSystemCol As Dictionary(Of IntPtr, HyDSystem)
    Private Shared drgSettings As Settings
    ''' <summary>
    ''' Set to the upper-cased command name just before each new symbol is added in the
    ''' command-ended handler. It is public, so other members can read it while that add runs.
    ''' </summary>
    Public CommandInProgress As String = ""
    ''' <summary>
    ''' True between command start and command end or cancel. The modified and erased handlers
    ''' return at once while it is False, so database changes made outside a command are not
    ''' recorded.
    ''' </summary>
    Private IsCommandActive As Boolean = False
    Private Shared ConnColLis As New Hashtable
    ''' <summary>
    ''' Swapped when another drawing becomes current and during block or sub-system editing.
    ''' Erase handling and command-end updates all act on whichever system is held here at the
    ''' time.
    ''' </summary>
    Public Shared WithEvents ActiveHydrawSystem As HyDSystem
    Private Shared ModelSpaceObjectIDs As Dictionary(Of IntPtr, ObjectId)

    ''' <summary>
    ''' Raised at most once per command end or handled cancel, and only when ActiveSystemUpdated
    ''' was set during that command. The flag is cleared right after.
    ''' </summary>
    Public Shared Event ActiveHyDrawSystemUpdated As ActiveHyDrawSystemUpdatedEventHandler
    Public Shared Event CommandEnded As CommandEndedEventHandler
    Public Shared Event CommandWillStart As CommandWillStartEventHandler
    Public Shared Event BlockEditingCommandEnded As BlockEditingCommandEndedEventHandler

#End Region
#Region "Handlers"

    ''' <summary>
    ''' On cancel, the database handlers that a slow command detached at its start are
    ''' attached again, as at command end. Only COPY, _COPY and GRIP_STRETCH are handled
    ''' further: symbols already appended before the cancel, and not erased, are still added to
    ''' the model as pasted items (isPasteClip True). Pending collections are then cleared so
    ''' they do not leak into the next command.
    ''' </summary>
    Private Sub CommandCancelledHandler(sender As Object, e As CommandEventArgs)
        Try
            If ActiveDWGDocument Is Nothing Then Exit Sub
            IsCommandActive = False
            AttachHandlesBack(e.GlobalCommandName)
            If e.GlobalCommandName.ToUpperInvariant = "COPY" Or e.GlobalCommandName.ToUpperInvariant = "_COPY" Or e.GlobalCommandName.ToUpperInvariant = "GRIP_STRETCH" Then
                If NewSymbols.Count > 0 Then
                    Dim isPasteClip As Boolean = True
                    ' This local Settings value hides the shared drgSettings field. It is read
                    ' from the MDI active document for this batch only.
                    Dim drgSettings As Settings = CUtility.ReadData(Acadapp.DocumentManager.MdiActiveDocument)
                    Dim oPasteTypesCol As New Collection()
                    Dim ItemIDCollection As New Collection()
                    Dim strDocPrefix As String = String.Empty
                    ' The ISO prefix is computed once and passed to every add in the loop,
                    ' rather than recomputed per symbol.
                    If drgSettings.NamingStyle = Settings.EnumNamingStyle.ISO Then
                        strDocPrefix = CUtility.GetISOPrefix(ActiveDWGDocument)
                    End If

                    For Each obj As ObjectId In NewSymbols
                        If Not obj.IsErased And Not obj.IsEffectivelyErased Then
                            AddNewItemsToActiveHyDrawSystem(obj, isPasteClip, strDocPrefix, drgSettings, oPasteTypesCol, ItemIDCollection)
                            SymbolsToProcessForItemID.Remove(obj)
                        End If
                    Next
                End If
                NewSymbols = New ObjectIdCollection
                SymbolsToProcessForItemID = New ObjectIdCollection
                ModifiedObjects = New ObjectIdCollection
                ' The update event fires once for the whole batch, after all adds, instead of
                ' once per symbol.
                If ActiveSystemUpdated = True Then
                    RaiseEvent ActiveHyDrawSystemUpdated(Nothing, ActiveDWGDocument)
                End If
                ActiveSystemUpdated = False
            End If
        Catch ex As System.Exception

        End Try

    End Sub

    Private Sub CommandWillStartHandler(sender As Object, e As CommandEventArgs)
        Try
            If ActiveDWGDocument Is Nothing Then Exit Sub
            If ActiveDWGDocument.Database Is Nothing Then Exit Sub
            IsCommandActive = True
            ' Listeners get CommandWillStart for every command, including empty names and "U",
            ' because the filter below comes after the raise.
            RaiseEvent CommandWillStart(sender, e)

            ' Empty names and "U" skip the detach step. AttachHandlesBack applies the same
            ' filter, so handlers are reattached only for commands that detached them and are
            ' not added a second time.
            If e.GlobalCommandName = "" Or e.GlobalCommandName.ToUpperInvariant = "U" Then
                Exit Sub
            End If

            If CommandsToExcludeForSlowness.Contains(e.GlobalCommandName.ToUpperInvariant) Then
                RemoveHandler ActiveDWGDocument.Database.ObjectAppended, AddressOf OnObjectAppended
                RemoveHandler ActiveDWGDocument.Database.ObjectModified, AddressOf ObjectModifiedHandler
                RemoveHandler ActiveDWGDocument.Database.ObjectErased, AddressOf ObjectErasedHandler
                ' Reappended objects, for example after REDO, are routed to the same handler
                ' as newly appended ones.
                RemoveHandler ActiveDWGDocument.Database.ObjectReappended, AddressOf OnObjectAppended
                RemoveHandler ActiveDWGDocument.Database.ObjectUnappended, AddressOf OnObjectUnappended
            End If
        Catch ex As System.Exception
            Log("OBM CommandWillStartHandler start")
        End Try
    End Sub

    Private Sub CommandEndedHandler(sender As Object, e As CommandEventArgs)
        Dim oSymbolProperty As SymbolProperty

        Try
            Log("Object manager command ended")
            If ActiveDWGDocument Is Nothing Then
                Exit Sub
            End If
            If ActiveDWGDocument.Database Is Nothing Then Exit Sub
            ' CommandEnded is raised before any filtering, so listeners see every ended
            ' command, including block editing, QUIT and CLOSE.
            RaiseEvent CommandEnded(sender, e)
            IsCommandActive = False
            oSymbolProperty = New SymbolProperty(ActiveDWGDocument)
            ' Block editing: names containing EDIT (-BEDIT, REFEDIT, EDITSYMBOL) switch to the
            ' sub-system model found in model space, or fall back to this drawing's own model.
            ' Names ending in CLOSE (BCLOSE, REFCLOSE) restore the drawing's own model.
            ' Pending new and modified ids are then discarded without being processed.
            If e.GlobalCommandName.ToUpperInvariant = "-BEDIT" Or e.GlobalCommandName.ToUpperInvariant = "BCLOSE" Or e.GlobalCommandName.ToUpperInvariant = "REFEDIT" Or e.GlobalCommandName.ToUpperInvariant = "REFCLOSE" Or e.GlobalCommandName.ToUpperInvariant = "EDITSYMBOL" Then
                If e.GlobalCommandName.Contains("EDIT") Then
                    ActiveHydrawSystem = GetHyDrawSystemForSubSystemFromModelSpace()
                    If ActiveHydrawSystem Is Nothing Then
                        ActiveHydrawSystem = HyDSystemCol.Item(ActiveDWGDocument.Window.Handle)
                    End If
                ElseIf e.GlobalCommandName.EndsWith("CLOSE") Then
                    ActiveHydrawSystem = HyDSystemCol.Item(ActiveDWGDocument.Window.Handle)
                End If
                RaiseEvent BlockEditingCommandEnded(sender, e)
                NewSymbols = New ObjectIdCollection
                SymbolsToProcessForItemID = New ObjectIdCollection
                ModifiedObjects = New ObjectIdCollection
                AttachHandlesBack(e.GlobalCommandName)
                Exit Sub
            End If
            Log("1")
            ' QUIT and CLOSE return before the collections are reset and before handlers are
            ' reattached.
            If e.GlobalCommandName.ToUpperInvariant = "QUIT" Or e.GlobalCommandName.ToUpperInvariant = "CLOSE" Then
                Log("close")
                Exit Sub
            End If
            If CommandstoHandle.Contains(e.GlobalCommandName.ToUpperInvariant) Then
                ' New symbols are processed before mirroring and before modified objects.
                ' Erased or effectively erased ids are skipped, which covers symbols appended
                ' and then removed within the same command.
                If NewSymbols.Count > 0 Then
                    Dim isPasteClip As Boolean = True
                    If ("|" & commandsWithItemID).Contains("|" & e.GlobalCommandName.ToUpperInvariant & "|") Then
                        isPasteClip = False
                    End If
                    Log("11")
                    Dim drgSettings As Settings = CUtility.ReadData(Acadapp.DocumentManager.MdiActiveDocument)
                    Log("12")
                    Dim oPasteTypesCol As New Collection()
                    Dim ItemIDCollection As New Collection()
                    Dim strDocPrefix As String = String.Empty
                    If drgSettings.NamingStyle = Settings.EnumNamingStyle.ISO Then
                        strDocPrefix = CUtility.GetISOPrefix(ActiveDWGDocument)
                    End If
                    Log("13")
                    oSymbolProperty = New SymbolProperty(ActiveDWGDocument)
                    Log("14")
                    For Each obj As ObjectId In NewSymbols
                        Log("15")
                        If Not obj.IsErased And Not obj.IsEffectivelyErased Then
                            CommandInProgress = e.GlobalCommandName.ToUpperInvariant
                            AddNewItemsToActiveHyDrawSystem(obj, isPasteClip, strDocPrefix, drgSettings, oPasteTypesCol, ItemIDCollection)
                            SymbolsToProcessForItemID.Remove(obj)
                        End If
                        Log("16")
                        ' For COPY and PASTECLIP, any new id that is a valid sub-system
                        ' reference also gets its child assembly IDs refreshed.
                        If e.GlobalCommandName.ToUpperInvariant = "PASTECLIP" Or e.GlobalCommandName.ToUpperInvariant = "COPY" Then
                            If (oSymbolProperty.IsValidSubSystem(obj)) Then
                                oSymbolProperty.UpadateSubSystemChildAssemblyID(obj)
                            End If
                        End If
                        Log("17")
                    Next
                End If
            End If
            Log("2")
            ' MirrorSchematics runs after the new mirrored symbols have been added to the
            ' model.
            If e.GlobalCommandName.ToUpperInvariant = "MIRROR" Then
                MirrorSchematics()
            End If
            Dim objMDeter As New ObjectIdCollection
            If ModifiedObjects IsNot Nothing Then
                If CommandsToHandleModifiedItems.Contains(e.GlobalCommandName.ToUpperInvariant) Then
                    Try
                        For Each oId As ObjectId In ModifiedObjects
                            ' Live modified ids update the model through
                            ' UpdateActiveHyDrawSystemWithoutUpdateInPropManager. Ids erased
                            ' by the time the command ends are removed from the model by
                            ' handle value.
                            If Not oId.IsErased And Not oId.IsEffectivelyErased Then
                                If e.GlobalCommandName.ToUpperInvariant = "_EATTEDIT" Or e.GlobalCommandName.ToUpperInvariant = "EATTEDIT" Then
                                Else
                                    UpdateActiveHyDrawSystemWithoutUpdateInPropManager(oId)
                                End If
                                ' For attribute editing, the item ID is saved and sub-system
                                ' child assembly IDs are refreshed. The general model update
                                ' above is not applied for this command.
                                If e.GlobalCommandName.ToUpperInvariant = "_EATTEDIT" Or e.GlobalCommandName.ToUpperInvariant = "EATTEDIT" Then
                                    SaveItemIdOnDoubleClick(oId)
                                    If oSymbolProperty Is Nothing Then
                                        oSymbolProperty = New SymbolProperty(ActiveDWGDocument)
                                    End If
                                    If (oSymbolProperty.IsValidSubSystem(oId)) Then
                                        oSymbolProperty.UpadateSubSystemChildAssemblyID(oId)
                                    End If
                                End If
                            Else
                                ActiveHydrawSystem.RemoveItembyID(oId.Handle.Value)

                            End If
                        Next
                    Catch ex As System.Exception

                    End Try
                End If
            End If
            Log("3")

            oSymbolProperty = Nothing
            ' DELETESYMBOL refreshes all four list tables at command end. Empty strings are
            ' passed where the erase handler would pass a single handle.
            If e.GlobalCommandName.ToUpperInvariant = "DELETESYMBOL" Or e.GlobalCommandName.ToUpperInvariant = "_DELETESYMBOL" Then
                UpdatePartListTableForErased()
                UpdateConnectorListTableForErased("")
                UpdatePortListTableForErased("")
                UpdateHoseListTableForErased()
            End If
            ' Handlers detached at command start for slow commands are restored before the
            ' pending collections are reset.
            AttachHandlesBack(e.GlobalCommandName)
            NewSymbols = New ObjectIdCollection
            ModifiedObjects = New ObjectIdCollection
            SymbolsToProcessForItemID = New ObjectIdCollection
            If ActiveSystemUpdated = True Then
                RaiseEvent ActiveHyDrawSystemUpdated(Nothing, ActiveDWGDocument)
            End If
            ActiveSystemUpdated = False
            Log("Object manager command ended ended")
        Catch ex As System.Exception
            Log("Object manager command ended exception " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors the filter in CommandWillStartHandler: only non-empty names other than "U" that
    ''' match the slowness list are reattached. AddHandler subscribes again on each call, so
    ''' this must run only after the matching RemoveHandler.
    ''' </summary>
    Private Sub AttachHandlesBack(oCommandName As String)
        If oCommandName <> "" Then
            If oCommandName.ToUpperInvariant <> "U" Then
                If CommandsToExcludeForSlowness.Contains(oCommandName.ToUpperInvariant) Then
                    AddHandler ActiveDWGDocument.Database.ObjectAppended, AddressOf OnObjectAppended
                    AddHandler ActiveDWGDocument.Database.ObjectModified, AddressOf ObjectModifiedHandler
                    AddHandler ActiveDWGDocument.Database.ObjectErased, AddressOf ObjectErasedHandler
                    AddHandler ActiveDWGDocument.Database.ObjectReappended, AddressOf OnObjectAppended
                    AddHandler ActiveDWGDocument.Database.ObjectUnappended, AddressOf OnObjectUnappended
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records what a handled command touched so the command-ended handler can resync the
    ''' model. The running command is read from the document's own CommandInProgress, not from
    ''' the field of the same name.
    ''' </summary>
    Private Sub ObjectModifiedHandler(sender As Object, e As ObjectEventArgs)
        If Not IsCommandActive Then Exit Sub
        If ActiveDWGDocument Is Nothing Then Exit Sub
        If ActiveDWGDocument.Database Is Nothing Then Exit Sub
        Log("OBM ObjectModifiedHandler ActiveDWGDocument Not nothing")
        Try
            If CommandsToHandleModifiedItems.Contains(ActiveDWGDocument.CommandInProgress.ToUpperInvariant) Then
                If TypeOf e.DBObject Is BlockReference Then
                    If Not e.DBObject.IsErased Then
                        ' An id is recorded once and only if it was not created by this
                        ' command. New symbols are fully handled by the add path.
                        If ModifiedObjects.Contains(e.DBObject.ObjectId) = False And NewSymbols.Contains(e.DBObject.ObjectId) = False Then
                            ModifiedObjects.Add(e.DBObject.ObjectId)
                        End If
                    End If
                ElseIf TypeOf e.DBObject Is Polyline Then
                    If Not e.DBObject.IsErased Then
                        If ModifiedObjects.Contains(e.DBObject.ObjectId) = False And NewSymbols.Contains(e.DBObject.ObjectId) = False Then
                            ModifiedObjects.Add(e.DBObject.ObjectId)
                        End If
                    End If
                ElseIf TypeOf e.DBObject Is AttributeReference Then
                    ' An edited attribute records its owner, the block reference, so the whole
                    ' symbol is resynced rather than the attribute alone.
                    If ModifiedObjects.Contains(e.DBObject.OwnerId) = False And NewSymbols.Contains(e.DBObject.OwnerId) = False Then
                        ModifiedObjects.Add(e.DBObject.OwnerId)
                    End If
                ElseIf TypeOf e.DBObject Is DBText Then
                    If ModifiedObjects.Contains(e.DBObject.ObjectId) = False And NewSymbols.Contains(e.DBObject.ObjectId) = False Then
                        ModifiedObjects.Add(e.DBObject.ObjectId)
                    End If
                ElseIf TypeOf e.DBObject Is MText Then
                    If ModifiedObjects.Contains(e.DBObject.ObjectId) = False And NewSymbols.Contains(e.DBObject.ObjectId) = False Then
                        ModifiedObjects.Add(e.DBObject.ObjectId)
                    End If
                End If
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' An erase removes the item from the model at once by handle value and flags the model as
    ''' updated. An unerase (Erased False, as on UNDO) records the object in ModifiedObjects so
    ''' the command-ended handler reprocesses it.
    ''' </summary>
    Private Sub ObjectErasedHandler(sender As Object, e As ObjectErasedEventArgs)
        If Not IsCommandActive Then Exit Sub
        If ActiveDWGDocument Is Nothing Then Exit Sub
        If ActiveDWGDocument.Database Is Nothing Then Exit Sub
        Try
            If e.Erased Then
                If TypeOf e.DBObject Is BlockReference Or TypeOf e.DBObject Is Polyline And ActiveHydrawSystem IsNot Nothing Then
                    ActiveHydrawSystem.RemoveItembyID(e.DBObject.Handle.Value)
                    ActiveSystemUpdated = True
                    ' The list tables are refreshed here only while the running command is
                    ' non-empty and is a substring of "_ERASE", such as "ERASE" or "_ERASE".
                    ' Other commands leave table refresh to their own paths.
                    If Not ActiveDWGDocument.CommandInProgress.Equals("") AndAlso "_ERASE".Contains(ActiveDWGDocument.CommandInProgress) Then
                        Dim oSymProperties As New SymbolProperty(ActiveDWGDocument)
                        Using tr As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction
                            Try
                                Dim oent As Entity = tr.GetObject(e.DBObject.ObjectId, OpenMode.ForRead, True)
                                ' The component type picks which tables to refresh. Ports
                                ' refresh the port and connector lists, connectors only the
                                ' connector list, hoses the hose and connector lists, and
                                ' anything else the part and connector lists. Every branch
                                ' passes this object's handle string to the connector refresh.
                                Dim CompType As String = oSymProperties.GetComponentType(oent)
                                If (CompType.ToUpperInvariant = "PORT") Then
                                    UpdatePortListTableForErased(e.DBObject.Handle.Value.ToString)
                                    UpdateConnectorListTableForErased(e.DBObject.Handle.Value.ToString)
                                ElseIf oSymProperties.IsHyDrawConnector(oent) Then
                                    UpdateConnectorListTableForErased(e.DBObject.Handle.Value.ToString)
                                ElseIf CompType.ToUpperInvariant = "HOSE" Then
                                    UpdateHoseListTableForErased()
                                    UpdateConnectorListTableForErased(e.DBObject.Handle.Value.ToString)
                                Else
                                    UpdatePartListTableForErased()
                                    UpdateConnectorListTableForErased(e.DBObject.Handle.Value.ToString)
                                End If
                                tr.Commit()
                            Catch ex As System.Exception
                                ' Any failure while reading the erased entity or refreshing
                                ' tables aborts this transaction. The model removal above has
                                ' already happened by then.
                                tr.Abort()
                            End Try
                        End Using
                    End If
                End If
            Else
                If TypeOf e.DBObject Is BlockReference Or TypeOf e.DBObject Is Polyline Then
                    If Not ModifiedObjects.Contains(e.DBObject.ObjectId) Then
                        ModifiedObjects.Add(e.DBObject.ObjectId)
                    End If
                End If
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Makes the newly current drawing the active one. A drawing already known and in
    ''' sub-system edit mode (UserData "EditMode" equal to EDITSUBSYSTEM) is rebuilt through
    ''' PopulateObjectManager, as is a drawing with no stored model. Otherwise the stored model
    ''' is selected.
    ''' </summary>
    Private Sub oDocsManager_BecameCurrent(sender As Object, e As DocumentCollectionEventArgs)
        Try
            If e.Document Is Nothing Then Exit Sub
            If Not e.Document.IsActive Then Exit Sub
            ActiveDWGDocument = e.Document
            If HyDSystemCol.ContainsKey(ActiveDWGDocument.Window.Handle) Then
                Dim CurriCommandInProgress As String = GetUserDataFromDoc(ActiveDWGDocument, "EditMode")
                If CurriCommandInProgress IsNot Nothing AndAlso CurriCommandInProgress.ToString.ToUpperInvariant.Equals("EDITSUBSYSTEM") Then
                    PopulateObjectManager()
                Else
                    ' Clearing the WithEvents field first detaches the old system's events
                    ' before the stored system is attached.
                    ActiveHydrawSystem = Nothing
                    ActiveHydrawSystem = HyDSystemCol.Item(ActiveDWGDocument.Window.Handle)
                End If
            Else
                PopulateObjectManager()
            End If
        Catch ex As System.Exception
            Log("OBM oDocsManager_BecameCurrent exception")
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the key is absent, so callers must check for Nothing before using
    ''' the value.
    ''' </summary>
    Public Function GetUserDataFromDoc(oDoc As Document, Key As String) As Object
        If oDoc.UserData.ContainsKey(Key) Then
            Return oDoc.UserData.Item(Key)
        End If
        Return Nothing
    End Function

    Private Sub oDocsManager_DocumentToBeDestroyed(sender As Object, e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then
            Exit Sub
        End If
        Try
            If ActiveDWGDocument Is Nothing Then
                Exit Sub
            End If
            If ActiveDWGDocument.Database Is Nothing Then Exit Sub
            ' Acts only when the closing drawing is the active one, matched by document name.
            ' Other drawings keep their handlers and their model entry.
            If e.Document.Name <> ActiveDWGDocument.Name Then Exit Sub
            ' Command and database handlers are detached before the drawing's model is removed
            ' from HyDSystemCol, keyed by the window handle of the closing document.
            RemoveHandler ActiveDWGDocument.CommandEnded, AddressOf CommandEndedHandler
            RemoveHandler ActiveDWGDocument.CommandWillStart, AddressOf CommandWillStartHandler
            RemoveHandler ActiveDWGDocument.CommandCancelled, AddressOf CommandCancelledHandler
            RemoveHandler ActiveDWGDocument.Database.ObjectModified, AddressOf ObjectModifiedHandler
            RemoveHandler ActiveDWGDocument.Database.ObjectErased, AddressOf ObjectErasedHandler
            RemoveHandler ActiveDWGDocument.Database.ObjectAppended, AddressOf OnObjectAppended
            RemoveHandler ActiveDWGDocument.Database.ObjectReappended, AddressOf OnObjectAppended
            RemoveHandler ActiveDWGDocument.Database.ObjectUnappended, AddressOf OnObjectUnappended
            If HyDSystemCol.ContainsKey(e.Document.Window.Handle) Then
                HyDSystemCol.Remove((e.Document.Window.Handle))
            End If
        Catch ex As System.Exception

        End Try
    End Sub

#End Region
End Class
