Imports System.ComponentModel
Imports System.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD.HyDrawCAD_ObjectsManager
Imports HyDrawCAD.HyDrawCAD_System
Imports System.Xml
Imports System.Reflection
Imports HyDrawCAD.HyDrawCAD_LibraryExplorer
Imports HyDrawCAD.FUpdateMessage
Imports Autodesk.AutoCAD
Imports HyDrawCAD2022_Utility
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Keeps hydraulic-schematic data consistent while AutoCAD editing commands run. During a handled
''' command, the database handlers only record the ids of appended, modified and erased entities in
''' per-command collections. When the command ends, or when a COPY or GRIP_STRETCH is cancelled,
''' OnCommandEndedExtended replays those collections inside one locked transaction. That pass moves
''' balloons, design notes, terminators and display texts, repairs stacks, ports and copied jumping
''' references, and deletes orphans; OnCommandEnded then resets every collection. Block-editor
''' sessions scale symbol geometry on entry and undo the scaling on close, with the edit state kept
''' in document xdata and UserData. Document events rebind oDocument, attach or detach per-document
''' handlers and create standard layers and registered apps, while the implied-selection handler
''' attaches context menus and highlights linked connection texts.
''' </summary>
Public Class HyDrawEventHandler
    ''' <summary>
    ''' Commands skipped by OnCommandWillStart's preparation. Every command list below is tested
    ''' with String.Contains against the whole constant, so a command name matches when it occurs
    ''' anywhere inside the text, even inside a longer entry. The comma and pipe separators play no
    ''' part in matching.
    ''' </summary>
    Const CommandExceptions As String = "QUIT, CLOSE"
    Const strConnIdentity As String = "ConnIdentity"
    ''' <summary>
    ''' Alignment commands. When they end they also trigger OnCommandEndedExtended, and
    ''' OnObjectModified records their object changes, just as for CommandstoHandle.
    ''' </summary>
    Const AlignCommandstoHandle As String = "LEFTALIGN,BOTTOM,MIDDLE,CENTRE,RIGHTALIGN,TOP,X-AXIS,Y-AXIS"
    ''' <summary>
    ''' Commands during which the database handlers collect ids and after which
    ''' OnCommandEndedExtended processes them. OnObjectErased listens only for this list, not for
    ''' the alignment or connection lists.
    ''' </summary>
    Const CommandstoHandle As String = "-BEDIT, EXPLODE, COPY, ERASE, PASTECLIP, EATTEDIT, MOVE, GRIP_STRETCH, OFFSET, MIRROR,ALIGNSYMPORTS,DROPGEOM"
    ''' <summary>
    ''' Commands during which OnObjectAppended records new entities as copies. During these commands
    ''' OnObjectModified also examines lines, arcs and envelopes.
    ''' </summary>
    Const EntityCreationCommands As String = "-BEDIT, EXPLODE, PASTECLIP, COPY, OFFSET, MIRROR, GRIP_STRETCH, OFFSET"
    ''' <summary>
    ''' When this command or -LAYER ends, OnCommandEnded refreshes the ribbon menu.
    ''' </summary>
    Const LibraryCommands As String = "LIBRARYEXPLORER"
    ''' <summary>
    ''' Commands that run with the appended, modified and erased handlers detached.
    ''' OnCommandWillStart removes the handlers and OnCommandEnded adds them back for the same
    ''' names, so these commands pay no per-object cost.
    ''' </summary>
    Const CommandsToExcludeForSlowness As String = "_REFEDIT|UPDATEPROPS|REFRESHPROPS|ADDNEWDISPPROPS|SHOWHIDEPROPS|_REFCLOSE|PURGEPROPS"
    ''' <summary>
    ''' Connection-drawing commands. Symbols modified while they run are relocated like moved
    ''' symbols in CommandEndedModeifiedSymbols, but their stack members are not moved along.
    ''' </summary>
    Const ConnectionCommands As String = "PRESLINE|RESERVOIRLINE|DRAINLINE|SUCTLINE|CONTROLLINE|WORKINGLINE|CUSTLINE1|CUSTLINE2|CUSTLINE3|CUSTLINE4|CUSTLINE5"

    ''' <summary>
    ''' Per-command collections: symbols and envelopes changed during the command, modified display
    ''' MTexts, and modified connection polylines. OnCommandEnded replaces all of them with empty
    ''' collections after every command except those caught by its UNDO and MREDO test.
    ''' </summary>
    Dim ModifiedSymbols As ObjectIdCollection
    Dim ModifiedConText As ObjectIdCollection
    Dim ModifiedConnection As ObjectIdCollection
    ''' <summary>
    ''' Block references, polylines and balloon objects appended by an entity-creation command, that
    ''' is, the copies. OnObjectModified ignores ids already in this collection, so a new copy is
    ''' never also treated as a moved original.
    ''' </summary>
    Dim NewSymbols As ObjectIdCollection
    ''' <summary>
    ''' Appended DBTexts that carry an envelope handle. NewSymbolEnvelopeHandle consumes them to
    ''' rebind or recreate the item-id texts of copied envelopes.
    ''' </summary>
    Dim oNewSymbolsAttr As ObjectIdCollection
    ''' <summary>
    ''' Polylines carrying a ConnIdentity string that were modified during an entity-creation
    ''' command.
    ''' </summary>
    Dim ConnectionDotsAdded As ObjectIdCollection
    ''' <summary>
    ''' Handle values of erased valid symbols. Its count, together with NewSymbols, decides whether
    ''' the unused-balloon, terminator, parts-list and design-note cleanup runs.
    ''' </summary>
    Dim ErasedSymbols As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Envelopes whose port symbols were erased. They are keyed by handle so that each envelope is
    ''' regenerated only once at command end.
    ''' </summary>
    Dim RegenEnvelope As Dictionary(Of Handle, ObjectId)
    ''' <summary>
    ''' The document whose events are handled. It is declared WithEvents, so the Handles clause on
    ''' ImpliedSelectionChanged follows whichever document is assigned here.
    ''' </summary>
    Dim WithEvents oDocument As Document
    ''' <summary>
    ''' Helper for symbol queries and balloon work. It is rebuilt whenever oDocument changes and set
    ''' to Nothing when a document closes, which is why several methods recreate it when it is
    ''' Nothing.
    ''' </summary>
    Dim symbProp As HyDrawCAD_InsertSymbol.SymbolProperty
    Dim HyDrawCoFunction As HyDrawCAD_CommonFunction.CCommand
    ''' <summary>
    ''' Context-menu manager shared by all documents; the selection handler attaches and detaches
    ''' menus through it.
    ''' </summary>
    Dim oContx As HyDrawContextMenu = New HyDrawContextMenu()
    ''' <summary>
    ''' Position of the last block reference opened for write during the command.
    ''' Db_ObjectOpenedForModify captures it before the edit applies; at command end each moved
    ''' symbol's own pre-move point is put here from PreviousBlkRefPosDict.
    ''' </summary>
    Dim PreviousBlkRefPosition As Point3d = New Point3d()
    ''' <summary>
    ''' Position of each block reference at the moment it was first opened for write during the
    ''' command, so that every symbol of a multiple move keeps its own pre-move point.
    ''' </summary>
    Dim PreviousBlkRefPosDict As New Dictionary(Of ObjectId, Point3d)
    ''' <summary>
    ''' Start point of each connection polyline at the moment it was first opened for write. At
    ''' command end this gives the displacement of that connection; the dictionary is replaced after
    ''' CommandEndedModeifiedConnection.
    ''' </summary>
    Dim PreviousPolyLinePosDict As New Dictionary(Of ObjectId, Point3d)
    ''' <summary>
    ''' Filled by IsSymbolPortConnected and passed on to UpdateConnectionNearSymbol.
    ''' </summary>
    Dim ConnectionLines As ObjectId()
    ''' <summary>
    ''' Ports found by IsSymbolPortConnected. ConnectionSplitonMove empties this collection after
    ''' using it.
    ''' </summary>
    Dim FreeCollinearPorts As ObjectIdCollection = New ObjectIdCollection()
    ''' <summary>
    ''' Members of the stack of the first stacked symbol processed during the command. It keeps
    ''' stack members from being moved a second time.
    ''' </summary>
    Dim AlreadyMovedSymbols As ObjectIdCollection = New ObjectIdCollection()
    ''' <summary>
    ''' Makes the stack-member move in CommandEndedModeifiedSymbols run only once per MOVE or
    ''' DROPGEOM. It is reset at command end.
    ''' </summary>
    Dim StackDropGeomeAlreadyMoved As Boolean = False
    Dim BasePoint As Point3d = New Point3d()
    Dim minBoundryExt(1) As Double
    Dim maxBoundryExt(1) As Double
    ''' <summary>
    ''' Stack members of the symbol being erased, plus the stack option read from the same
    ''' StackData. After the erase, the auto-stack call in OnCommandEndedExtended uses both to
    ''' restack the survivors.
    ''' </summary>
    Private StackedObjectIDs As New ObjectIdCollection()
    Private StackedOption As Integer = 0
    ''' <summary>
    ''' Ids of erased valid symbols. They are removed from StackedObjectIDs before restacking.
    ''' </summary>
    Dim ErasedSymbolsCollection As New ObjectIdCollection()
    Private EditedSymbolObjID As New ObjectId
    ''' <summary>
    ''' Ids from each implied selection. The collection is cleared when COPY or COPYCLIP starts.
    ''' </summary>
    Private CopiedEntities As ObjectIdCollection = New ObjectIdCollection()
    ''' <summary>
    ''' Appended DBText and MText ids from entity-creation commands that may be copied connection
    ''' display texts. It is emptied when COPY or COPYCLIP starts and at every command end.
    ''' CopyConDispTextOtherDrawing removes the texts it claims, and DeleteCopiedDisplayTextConLine
    ''' erases the remaining ones that carry HyDrawConText xdata.
    ''' </summary>
    Dim oNewSymbolsAttrConLine As ObjectIdCollection = New ObjectIdCollection()
    ''' <summary>
    ''' MIRRTEXT value saved before EXPLODE forces it to 1. CommandEndedModeifiedSymbols writes it
    ''' back.
    ''' </summary>
    Dim MirrTextVal As Integer = 0
    Dim PropertyManagerVisible As Boolean = False
    'This is used to store the objectids of connection lines and text coming from jumping reference display type
    Private HighlightedConnectionsAndText As ObjectIdCollection = New ObjectIdCollection()

    ''' <summary>
    ''' Document-collection events are hooked once for the whole session. Per-document database and
    ''' command handlers are attached here only for the document active at load time;
    ''' OnDocumentCreated attaches them to every document opened later.
    ''' </summary>
    Public Sub New()
        ErasedSymbols = New Microsoft.VisualBasic.Collection
        RegenEnvelope = New Dictionary(Of Handle, ObjectId)
        ModifiedSymbols = New ObjectIdCollection()
        ModifiedConnection = New ObjectIdCollection()
        ModifiedConText = New ObjectIdCollection()
        NewSymbols = New ObjectIdCollection()
        oNewSymbolsAttr = New ObjectIdCollection()
        ConnectionDotsAdded = New ObjectIdCollection()
        Dim Doc As DocumentCollection = Application.DocumentManager
        AddHandler Doc.DocumentBecameCurrent, AddressOf OnDocumentBecameCurrent
        AddHandler Doc.DocumentToBeDeactivated, AddressOf OnDocumentToBeDeactivated
        AddHandler Doc.DocumentToBeDestroyed, AddressOf OnDocumentToBeDestroyed
        AddHandler Doc.DocumentCreated, AddressOf OnDocumentCreated
        ' The lock-mode event carries the name of the command taking the lock and can veto it,
        ' which is how vetoLineCommand blocks block-saving before it runs.
        AddHandler Doc.DocumentLockModeChanged, AddressOf vetoLineCommand
        Doc = Nothing
        If Not Application.DocumentManager.MdiActiveDocument Is Nothing Then
            oDocument = Application.DocumentManager.MdiActiveDocument
            ' ObjectReappended shares the append handler, so reappended objects are recorded in
            ' the same way as new ones.
            AddHandler oDocument.Database.ObjectModified, AddressOf OnObjectModified
            AddHandler oDocument.Database.ObjectErased, AddressOf OnObjectErased
            AddHandler oDocument.Database.ObjectAppended, AddressOf OnObjectAppended
            AddHandler oDocument.Database.ObjectReappended, AddressOf OnObjectAppended
            AddHandler oDocument.CommandEnded, AddressOf OnCommandEnded
            AddHandler oDocument.CommandWillStart, AddressOf OnCommandWillStart
            AddHandler oDocument.CommandCancelled, AddressOf CommandFailedOrCanceledHandler
            ' Helpers bound to the initial document; OnDocumentBecameCurrent and OnDocumentCreated
            ' rebuild them for other documents.
            symbProp = New HyDrawCAD_InsertSymbol.SymbolProperty(oDocument)
            HyDrawCoFunction = New HyDrawCAD_CommonFunction.CCommand(oDocument)
        End If
    End Sub

    '  this handler  checks the movefiles in memory when the command
    ' is about to start. If the command is Bedit and there are movefiles then it cancels
    ' the Bedit command
    <DebuggerStepThrough()> _
    Private Sub vetoLineCommand(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.DocumentLockModeChangedEventArgs)
        ' Vetoes BSAVE and -BSAVE, with a command-line message, when IsOpenINBE is true and
        ' IsOpenForEditing reports "1". BEDIT and -BEDIT fall into an empty branch and are let
        ' through. Exceptions are swallowed, so a failure here never vetoes a lock.
        Dim doc As Document
        doc = Application.DocumentManager.MdiActiveDocument
        If doc Is Nothing Then
            Exit Sub
        Else
            If Not doc.IsActive Then
                Exit Sub
            End If
        End If
        Try
            If e.GlobalCommandName.ToUpperInvariant() = "BEDIT" Or e.GlobalCommandName.ToUpperInvariant() = "-BEDIT" Then
            ElseIf e.GlobalCommandName.ToUpperInvariant() = "BSAVE" Or e.GlobalCommandName.ToUpperInvariant() = "-BSAVE" Then
                If IsOpenINBE() Then
                    Dim result As String = ""
                    If IsOpenForEditing(result) = True Then
                        If result = "1" Then
                            e.Veto()
                            doc.Editor.WriteMessage("Command not allowed in Edit Mode.")
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CommandFailedOrCanceledHandler _
    (ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
        ' A COPY or GRIP_STRETCH ended by cancel still leaves ids gathered by the object handlers.
        ' Routing it through OnCommandEnded processes those ids and resets the per-command state,
        ' and a slow command gets its database handlers back there; other cancelled commands get
        ' neither step. The open-for-modify handler of a cancelled command is detached.
        If Not oDocument Is Nothing Then RemoveHandler oDocument.Database.ObjectOpenedForModify, AddressOf Db_ObjectOpenedForModify
        If e.GlobalCommandName.ToUpperInvariant = "COPY" Or e.GlobalCommandName.ToUpperInvariant = "_COPY" Or e.GlobalCommandName.ToUpperInvariant = "GRIP_STRETCH" Or CommandsToExcludeForSlowness.Contains(e.GlobalCommandName.ToUpperInvariant()) Then
            OnCommandEnded(sender, e)
        End If
    End Sub

    Private Sub OnCommandWillStart(ByVal sender As Object, ByVal e As CommandEventArgs)
        If oDocument Is Nothing Then Exit Sub
        ' Substring test against the exception list. QUIT and CLOSE skip all preparation but still
        ' set the command-active flag at the end.
        If CommandExceptions.Contains(e.GlobalCommandName.ToUpperInvariant) Then
        Else
            Try
                Dim sm As String = String.Empty
                If e.GlobalCommandName.ToUpperInvariant.Equals("-BEDIT") Then
                    ' The editor scale is stored only when exactly one object was preselected, and
                    ' it is taken from that symbol's scale. CommandEndedBEdit later scales the
                    ' editor contents by this value.
                    If VariablesNFunctions.ImpliedSelectedObjIDs.Count = 1 Then
                        HyDrawCAD_CommonFunction.CCommand.SetSymbolRefScaleForEdit(oDocument, GetSymbolScale(oDocument, VariablesNFunctions.ImpliedSelectedObjIDs(0)))
                    End If
                End If
                If e.GlobalCommandName.ToUpperInvariant.Equals("BCLOSE") Then
                    Dim Edittype As New EditorType
                    Dim symblType As String = ""
                    Dim EditM As EditMode = ReadEditModeAndTypeFromXData(Edittype, symblType)
                    ' This condition must stay identical to the one in CommandEndedBEdit. Entities
                    ' scaled by sf when the editor opened are scaled by 1/sf here before the
                    ' close. For example, sf 2 enlarges the geometry by 2 on entry, and 0.5 here
                    ' restores the original size.
                    If (EditM = EditMode.IsEditSymbol And Not Edittype = EditorType.IsBlockEditor) Or _
                       (EditM = EditMode.IsEditMaster And Edittype = EditorType.IsSymbolEditor) Then
                        Dim sf As Double = HyDrawCAD_CommonFunction.CCommand.GetSybmolRefScaleForEdit(oDocument, True)
                        ScaleAllEntites(oDocument, 1 / sf, False)
                    End If
                End If
                If e.GlobalCommandName.ToUpperInvariant.Equals("BSAVE") Then
                    ' While nested blocks remain on the edit list, the insertion-point marker is
                    ' removed before saving.
                    If GetNestedBlockListCount(oDocument) <> 0 Then
                        RemoveInsertionPoint(oDocument)
                    End If
                End If
                If e.GlobalCommandName.ToUpperInvariant.Equals("COPYCLIP") Or e.GlobalCommandName.ToUpperInvariant.Equals("COPY") Then
                    ' A new copy starts fresh lists of selected ids and of candidate copied
                    ' display texts. OnCommandEnded clears the texts' list again.
                    CopiedEntities = New ObjectIdCollection()
                    oNewSymbolsAttrConLine = New ObjectIdCollection()
                End If
                If e.GlobalCommandName.ToUpperInvariant.Equals("EXPLODE") Then
                    ' MIRRTEXT is forced to 1 for the explode; CommandEndedModeifiedSymbols
                    ' restores the saved value afterwards.
                    MirrTextVal = CInt(Application.GetSystemVariable("MIRRTEXT"))
                    Application.SetSystemVariable("MIRRTEXT", 1)
                End If
                'Adding object opened for modify event handler in order to update connection
                If e.GlobalCommandName.ToUpperInvariant.Equals("GRIP_STRETCH") Or e.GlobalCommandName.ToUpperInvariant.Equals("MOVE") Or _
                   e.GlobalCommandName.ToUpperInvariant.Equals("DROPGEOM") Or e.GlobalCommandName.ToUpperInvariant.Equals("ERASE") Then
                    ' The open-for-modify handler records pre-edit positions before the command
                    ' changes them. CommandEndedModeifiedConnection, CommandEndedModeifiedSymbols
                    ' or OnCommandEndedExtended removes it again, and each RemoveHandler drops one
                    ' attachment; OnCommandEnded, or the cancel, removes it when none of them ran.
                    PreviousBlkRefPosDict = New Dictionary(Of ObjectId, Point3d)
                    AddHandler oDocument.Database.ObjectOpenedForModify, AddressOf Db_ObjectOpenedForModify
                End If
                ' These handlers stay detached until OnCommandEnded reattaches them for the same
                ' command names.
                If CommandsToExcludeForSlowness.Contains(e.GlobalCommandName.ToUpperInvariant()) Then
                    RemoveHandler oDocument.Database.ObjectAppended, AddressOf OnObjectAppended
                    RemoveHandler oDocument.Database.ObjectModified, AddressOf OnObjectModified
                    RemoveHandler oDocument.Database.ObjectErased, AddressOf OnObjectErased
                End If
                log("LicenseCheck")
                ' When the license check fails, two Ctrl+C characters queued to the command line
                ' cancel the command that is starting. The Catch below does the same if anything
                ' above throws.
                If Not clsRibbonMenu.LicenseCheck() Then
                    oDocument.SendStringToExecute(ChrW(3) & ChrW(3), True, False, False)
                    If sm.Trim() <> String.Empty Then
                        oDocument.Editor.WriteMessage(sm)
                    End If
                End If
            Catch ex As Exception
                log("will start " + ex.Message)
                oDocument.SendStringToExecute(ChrW(3) & ChrW(3), True, False, False)
            End Try
        End If
        ' Set for every command, the excepted ones included; OnCommandEnded clears it first thing.
        VariablesNFunctions.mvarIsCommandActive = True
    End Sub

    Private Sub Db_ObjectOpenedForModify(sender As Object, e As ObjectEventArgs)
        log("Db_ObjectOpenedForModify")
        If oDocument Is Nothing Then Exit Sub
        If Not oDocument.IsActive Then Exit Sub
        Try
            ' This event fires before the object changes, so positions read here are pre-edit
            ' values. For block references the first position seen per id is kept, and the last
            ' one opened is also held on its own. For polylines the first start point seen per id
            ' is kept, and later opens of the same line are ignored.
            If TypeOf (e.DBObject) Is BlockReference Then
                Dim blkRef As BlockReference = e.DBObject
                Dim CurrntCmd As String = oDocument.CommandInProgress.ToUpperInvariant
                ' During ERASE, the stack members and stack option of a stacked symbol are
                ' captured now, while its StackData can still be read. They are used for
                ' restacking after the erase.
                If CurrntCmd.Equals("ERASE") Then
                    If IsStack(blkRef) Then
                        StackedObjectIDs = IsStacked(blkRef)
                    End If
                End If
                PreviousBlkRefPosition = blkRef.Position
                If Not PreviousBlkRefPosDict.ContainsKey(blkRef.ObjectId) Then
                    PreviousBlkRefPosDict.Add(blkRef.ObjectId, blkRef.Position)
                End If
            ElseIf TypeOf (e.DBObject) Is Polyline Then
                Dim Conline As Polyline = DirectCast(e.DBObject, Polyline)
                If Not PreviousPolyLinePosDict.ContainsKey(Conline.ObjectId) Then
                    PreviousPolyLinePosDict.Add(Conline.ObjectId, Conline.StartPoint)
                End If
            End If
        Catch ex As Exception
        End Try
        log("Db_ObjectOpenedForModify finished")
    End Sub

    Private Sub SendCommand(ByVal Name As String)
        ' Two Ctrl+C characters cancel anything running, then the command string follows with
        ' Enter and echo on, and another cancel is queued after it. Name must therefore carry all
        ' of its own inputs, separated by carriage returns.
        oDocument.SendStringToExecute(ChrW(3) & ChrW(3), True, False, False)
        oDocument.SendStringToExecute(Name & vbCr, True, False, True)
        oDocument.SendStringToExecute(ChrW(3) & ChrW(3), True, False, False)
    End Sub

    Private Sub ShowHidePropManagerAndIsoOnEdit(ByVal LibraryType As String, ByVal EditMode As Boolean, _
                                                Optional ByVal drgSettimgs As Settings = Nothing)
        If oDocument Is Nothing Then Exit Sub
        If Not oDocument.IsActive Then Exit Sub
        ' When the editor opens for a subsystem, the property manager is shown and its visibility
        ' is recorded in UserData so ShowHidePropManagerAndIsoAfterEdit can restore it later; the
        ' ISO palette is hidden. Any other library type loads the ISO palette if the drawing
        ' settings ask for it and hides the property manager. drgSettimgs is read only in that
        ' second branch.
        If LibraryType.ToUpperInvariant() = "SUBSYSTEM" Then
            If Not HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet Is Nothing Then
                HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Visible = True
                PublicModule.AddUserDataInDoc(oDocument, "PropManagerVisible", True)
            End If
            HyDrawCAD_ISOBuidingBlocks.VESTCommands.HideISOBuildingBlocks()
        Else
            If drgSettimgs.ISOElementLoadAtStartup = True Then
                HyDrawCAD_ISOBuidingBlocks.VESTCommands.LoadISOBuildingBlocks()
            End If
            If Not HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet Is Nothing Then
                HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Visible = False
            End If
        End If
    End Sub

    Private Sub ShowHidePropManagerAndIsoAfterEdit(oDocument As Document, AfterEdit As Boolean)
        Try
            If oDocument Is Nothing Then Exit Sub
            If Not oDocument.IsActive Then Exit Sub
            Dim drgSettimgs As Settings = CUtility.ReadData(oDocument)
            ' An AddEditType record means an edit session is open; its fourth item holds the
            ' library type.
            Dim rb As ResultBuffer = ReadDocumentXData("AddEditType")
            'If ISO element load at start up and flag is saved in active document xdata called by bedit command
            If Not rb Is Nothing Then
                Dim sLibraryType As String = rb.AsArray(3).Value
                If sLibraryType.ToUpperInvariant.Equals("SUBSYSTEM") Then
                    If Not HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet Is Nothing Then
                        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Visible = True
                        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.DisplayPalette = CStr(True)
                    End If
                Else
                    If drgSettimgs.ISOElementLoadAtStartup = True Then
                        HyDrawCAD_ISOBuidingBlocks.VESTCommands.LoadISOBuildingBlocks()
                    Else
                        'This function will call to close existing open ISO palatte
                        HyDrawCAD_ISOBuidingBlocks.VESTCommands.HideISOBuildingBlocks()
                    End If
                    If Not HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet Is Nothing Then
                        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Visible = False
                        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.DisplayPalette = CStr(False)
                    End If

                End If
            Else
                ' With no edit record, the property-manager visibility saved when a subsystem edit
                ' began is restored. AfterEdit True consumes the saved value so it is applied only
                ' once. The document-switch call passes False, so the value survives until the
                ' edit actually closes.
                Dim value As Boolean = False
                If oDocument.UserData.ContainsKey("PropManagerVisible") = True Then
                    value = oDocument.UserData.Item("PropManagerVisible")
                    If AfterEdit Then
                        oDocument.UserData.Remove("PropManagerVisible")
                    End If
                    If Not HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet Is Nothing Then
                        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Visible = value
                        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.DisplayPalette = value.ToString
                    End If
                End If
                ' Outside an edit session the ISO palette is always hidden, if it exists.
                If Not HyDrawCAD_ISOBuidingBlocks.VESTCommands.ISOBuilingBlocksPaletteSet Is Nothing Then
                    HyDrawCAD_ISOBuidingBlocks.VESTCommands.HideISOBuildingBlocks()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SendZoomCommandForEditor(ByVal oEditModeType As EditMode, ByVal oUnit As Settings.EnumUnitType)
        ' Only adding a master or building a symbol zooms the view. The zoom window is centred on
        ' the origin, with corners chosen by drawing unit; editing an existing symbol keeps the
        ' current view.
        If (oEditModeType = EditMode.IsAddMaster Or oEditModeType = EditMode.IsBuildSymbol) Then
            If oUnit = HyDrawCAD2022_Utility.Settings.EnumUnitType.InchPound Then
                SendCommand("_ZOOM" & vbCr & "_W" & vbCr & "-30,15" & vbCr & "30,-15" & vbCr)
            Else
                SendCommand("_ZOOM" & vbCr & "_W" & vbCr & "-1.2,0.6" & vbCr & "1.2,-0.6" & vbCr)
            End If
        ElseIf (oEditModeType = EditMode.IsEditSymbol) Then
        End If
    End Sub

    ''' <summary>
    ''' Runs after BCLOSE. It either reopens the editor for a nested block or ends the edit session.
    ''' </summary>
    Private Sub CommandEndedBClose()

        Try
            Dim resultString As String
            ' UpdateNestedBlockListXData returns the next block still on the nested-edit list. A
            ' non-empty name means the editor must reopen for that block; the reopen is flagged as
            ' internal so CommandEndedBEdit scales it, and the editor type is chosen from the edit
            ' mode.
            resultString = UpdateNestedBlockListXData(oDocument, False)
            If Not resultString = "" Then
                SendCommand("_-bedit " & resultString)
                SetEditUserDataInDoc(oDocument, True)
                Dim editor As EditMode
                Dim Enditortype As String = ""
                editor = ReadEditModeFromXData(Enditortype)
                If (editor = EditMode.IsEditMaster) Then
                    UpdateEditTypeInXData(oDocument, EditorType.IsLibraryEditor)
                Else
                    UpdateEditTypeInXData(oDocument, EditorType.IsSymbolEditor)
                End If
            Else
                ' No nested block remains: grid and linetype scale are reset, the edit record is
                ' deleted and the palettes are restored for normal drafting.
                SetgridSpacingAndLTSToDefault(oDocument)
                DeleteExtensionData(oDocument)
                ShowHidePropManagerAndIsoAfterEdit(oDocument, True)
            End If
        Catch ex As Exception
            log("command ended bclose " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after -BEDIT and prepares the editor for the edit mode recorded in the document.
    ''' </summary>
    Private Sub CommandEndedBEdit()

        Try
            Dim editor As New EditorType
            Dim libType As String = ""
            ' EditMode.None means the editor was opened outside a HyDraw edit session, so none of
            ' the setup below runs; only the window is made visible.
            Dim curEditMode As EditMode = ReadEditModeAndTypeFromXData(editor, libType)
            If Not curEditMode = PublicModule.EditMode.None Then
                Autodesk.AutoCAD.Internal.AcAeUtilities.ShowAuthorPalette(False)
                Dim drgSettimgs As Settings = CUtility.ReadData(oDocument)
                UpdateNestedBlockListXData(oDocument, True)
                ' The flag written by SetEditUserDataInDoc separates an internally sent -BEDIT
                ' from a user-typed one. A user-started editor is recorded as the plain block
                ' editor and is not scaled. An internal one scales its contents by the stored
                ' symbol scale, and BCLOSE undoes that scaling.
                If GetEditUserDataInDoc(oDocument) = False Then
                    UpdateEditTypeInXData(oDocument, EditorType.IsBlockEditor)
                    editor = EditorType.IsBlockEditor
                Else
                    If (curEditMode = EditMode.IsEditSymbol And Not editor = EditorType.IsBlockEditor) Or _
                       (curEditMode = EditMode.IsEditMaster And editor = EditorType.IsSymbolEditor) Then
                        Dim sf As Double = HyDrawCAD_CommonFunction.CCommand.GetSybmolRefScaleForEdit(oDocument, False)
                        ScaleAllEntites(oDocument, sf, True)
                    End If
                End If
                If Not curEditMode = PublicModule.EditMode.None Then
                    If editor = EditorType.IsSymbolEditor Then
                        'This will insert a note at the insertion point with the library type having path pointing to subsystem
                        HyDrawCAD_CommonFunction.CCommand.InsertPointerAtInsertionPoint(False, libType)
                    ElseIf editor = EditorType.IsLibraryEditor Then
                        'This will insert a note at the insertion point
                        HyDrawCAD_CommonFunction.CCommand.InsertPointerAtInsertionPoint(True, libType)
                    End If
                    SendZoomCommandForEditor(curEditMode, drgSettimgs.DrawingUnit)
                End If
                ' The flag is cleared so that the next -BEDIT typed by the user is not mistaken
                ' for an internal one.
                SetEditUserDataInDoc(oDocument, False)
                ShowHidePropManagerAndIsoOnEdit(libType, True, drgSettimgs)
                If curEditMode = EditMode.IsEditMaster Then
                    ' Master edits get a fixed grid spacing while keeping the current linetype
                    ' scale.
                    SetgridSpacingAndLTS(oDocument, 0.5, oDocument.Database.Ltscale, 0.5, libType, False)
                End If
            End If
            oDocument.Window.Visible = True
        Catch ex As Exception
            log("command ended bedit " + ex.Message)
        End Try
    End Sub

    Public Sub MakePreviousDocumentCurrent()
        Dim doc As DocumentCollection
        Try
            doc = Application.DocumentManager
            'next line may throw the exception
            For Each ProDoc As Document In doc
                If Not ProDoc Is Nothing Then
                    ' Only the first open document flagged with PrevDoc becomes active. The flag
                    ' is removed so the switch happens once, and that document's window is
                    ' maximised.
                    If ProDoc.UserData.ContainsKey("PrevDoc") Then
                        doc.MdiActiveDocument = ProDoc
                        doc.CurrentDocument = ProDoc
                        ProDoc.UserData.Remove("PrevDoc")
                        ProDoc.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Maximized
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            log("MakePreviousDocumentCurrent Exception")
        End Try
    End Sub

    ''' <summary>
    ''' Central end-of-command handler. It clears the active flag, refreshes UI state, runs the
    ''' editor follow-up for -BEDIT, BCLOSE and EDITSYMBOL, runs OnCommandEndedExtended for handled
    ''' commands, and then resets all per-command state.
    ''' </summary>
    Private Sub OnCommandEnded(ByVal sender As Object, ByVal e As CommandEventArgs)
        If oDocument Is Nothing Then Exit Sub
        If Not oDocument.IsActive Then Exit Sub
        Try
            log("On command ended")
            ' Cleared first; the database handlers return early while
            ' VariablesNFunctions.IsCommandActive is False.
            VariablesNFunctions.mvarIsCommandActive = False
            HyDrawCAD_LibraryExplorer.VESTCommands.UpdateButtonState()
            log("On command ended UpdateButtonState done")
            HyDrawCAD_PropertyManager.PropertyManager.CommandInProgress = e.GlobalCommandName.ToUpperInvariant()
            ' This is a substring test, so any command name contained in this text, such as REDO
            ' or U, also exits here. The per-command collections below are then not reset.
            If "UNDO|MREDO".Contains(e.GlobalCommandName.ToUpperInvariant()) Then
                Exit Sub
            End If
            If e.GlobalCommandName.ToUpperInvariant.Equals("-BEDIT") Then
                CommandEndedBEdit()
            End If

            If (e.GlobalCommandName.ToUpperInvariant.Equals("BCLOSE")) Then
                CommandEndedBClose()
            End If

            ' EDITSYMBOL records a symbol-editor session and sets the internal flag, so a later
            ' -BEDIT is handled as internal.
            If (e.GlobalCommandName.ToUpperInvariant.Equals("EDITSYMBOL")) Then
                UpdateEditTypeInXData(oDocument, EditorType.IsSymbolEditor)
                SetEditUserDataInDoc(oDocument, True)
            End If

            If LibraryCommands.Contains(e.GlobalCommandName.ToUpperInvariant) Or e.GlobalCommandName.ToUpperInvariant = "-LAYER" Then
                If e.GlobalCommandName.ToUpperInvariant = "-LAYER" Then
                    ' After -LAYER, the layer xdata is regenerated from the ChangeSymbolColor
                    ' setting of the active document.
                    Dim lyrSettings As New LayerSettings
                    Dim oUtility As New CUtility
                    Dim oSettings As New Settings
                    oSettings = oUtility.ReadDataFromActiveDocument
                    lyrSettings.UpdateLayerXData(oDocument, oSettings.ChangeSymbolColor)
                    lyrSettings = Nothing
                    oUtility = Nothing
                End If
                Dim rm As clsRibbonMenu = New clsRibbonMenu
                rm.RefreshRibbonMenu()
                rm = Nothing
            End If
            'Added 15 Mar 2013
            If e.GlobalCommandName.ToUpperInvariant <> String.Empty Then
                ' Only commands in the handled, alignment and connection lists get the
                ' end-of-command processing.
                If CommandstoHandle.Contains(e.GlobalCommandName.ToUpperInvariant) Or AlignCommandstoHandle.Contains(e.GlobalCommandName.ToUpperInvariant) Or ConnectionCommands.Contains(e.GlobalCommandName.ToUpperInvariant) Then
                    OnCommandEndedExtended(e.GlobalCommandName)
                End If
                If CommandsToExcludeForSlowness.Contains(e.GlobalCommandName.ToUpperInvariant()) Then
                    AddHandler oDocument.Database.ObjectAppended, AddressOf OnObjectAppended
                    AddHandler oDocument.Database.ObjectModified, AddressOf OnObjectModified
                    AddHandler oDocument.Database.ObjectErased, AddressOf OnObjectErased
                End If
            End If
            RemoveHandler oDocument.Database.ObjectOpenedForModify, AddressOf Db_ObjectOpenedForModify
            ' Resets all per-command state so the next command starts empty; the ids collected
            ' here are meaningful only for the command that gathered them.
            StackDropGeomeAlreadyMoved = False
            ModifiedSymbols = Nothing
            ModifiedConnection = Nothing
            NewSymbols = Nothing
            If Not oNewSymbolsAttr Is Nothing Then
                oNewSymbolsAttr = Nothing
            End If
            AlreadyMovedSymbols = New ObjectIdCollection()
            ModifiedConnection = New ObjectIdCollection()
            ModifiedSymbols = New ObjectIdCollection()
            NewSymbols = New ObjectIdCollection()
            oNewSymbolsAttr = New ObjectIdCollection()
            ErasedSymbols = Nothing
            ErasedSymbols = New Microsoft.VisualBasic.Collection
            ConnectionDotsAdded = Nothing
            ConnectionDotsAdded = New ObjectIdCollection()
            RegenEnvelope = Nothing
            RegenEnvelope = New Dictionary(Of Handle, ObjectId)
            StackedObjectIDs = New ObjectIdCollection
            ErasedSymbolsCollection = New ObjectIdCollection
            ModifiedConText = New ObjectIdCollection
            oNewSymbolsAttrConLine = New ObjectIdCollection()
            StackedOption = 0
            log("on ended Ended")
        Catch ex As Exception
            log("on ended " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores BEDITCommandSentInternally in UserData, replacing any earlier value. A missing key
    ''' reads back as False through GetEditUserDataInDoc.
    ''' </summary>
    Private Sub SetEditUserDataInDoc(ByVal oActiveDocument As Document, ByVal SentInternally As Boolean)
        Try
            If oActiveDocument.UserData.ContainsKey("BEDITCommandSentInternally") = True Then
                oActiveDocument.UserData.Remove("BEDITCommandSentInternally")
            End If
            oActiveDocument.UserData.Add("BEDITCommandSentInternally", SentInternally)
        Catch ex As Exception
            log("SetEditUserDataInDoc Exception")
        End Try
    End Sub

    Private Function GetEditUserDataInDoc(ByVal oActiveDocument As Document) As Boolean
        Try
            If oActiveDocument.UserData.ContainsKey("BEDITCommandSentInternally") = True Then
                Return oActiveDocument.UserData.Item("BEDITCommandSentInternally")
            End If
        Catch ex As Exception
            log("GetEditUserDataInDoc Exception")
        End Try
        Return False
    End Function

    Private Sub OnCommandEndedExtended(ByVal oCommandName As String)
        ' One document lock named after the command and one transaction cover every step. Any
        ' uncaught exception therefore aborts all the changes made here together.
        Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, oCommandName, oCommandName, False)
            Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
                Try
                    ' Order matters. Connections are processed first, while
                    ' PreviousPolyLinePosDict still holds their start points; then modified
                    ' symbols; then copies and display texts.
                    If ModifiedConnection.Count > 0 Then
                        CommandEndedModeifiedConnection(acTrans, oCommandName)
                    End If
                    If ModifiedSymbols.Count > 0 Then
                        CommandEndedModeifiedSymbols(acTrans, oCommandName)
                    End If
                    ' EXPLODE stops after the modified-symbol step, which handles the exploded
                    ' children.
                    If Not oCommandName.ToUpperInvariant.Equals("EXPLODE") Then
                        If NewSymbols.Count > 0 Then
                            CommandEndedNewSymbols(acTrans, oCommandName)
                        End If
                        If ModifiedConText.Count > 0 Then
                            CommandEndedModifiedConText(acTrans, oCommandName)
                        End If
                        ' Cleanup runs whenever something was erased or copied. The
                        ' open-for-modify handler is detached first so that the cleanup's own
                        ' writes do not overwrite the recorded positions.
                        If ErasedSymbols.Count > 0 Or NewSymbols.Count > 0 Then
                            RemoveHandler oDocument.Database.ObjectOpenedForModify, AddressOf Db_ObjectOpenedForModify
                            symbProp.DeleteAllUnUsedBalloons(acTrans)
                            HyDrawCAD_CommonFunction.CCommand.DeleteAllUnUsedTerminators(oDocument, acTrans)
                            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdatePartListTableForErased()
                            HyDrawCAD_CommonFunction.CCommand.DeleteAllUnUsedDesignNotes(oDocument, acTrans)
                            'Until version 5.3 auto stack support here
                            If (oCommandName.ToUpperInvariant() = "ERASE" Or oCommandName.ToUpperInvariant.Equals("_ERASE")) And Not StackedOption = 0 Then
                                For Each StackedobjId As Object In ErasedSymbolsCollection
                                    Dim Stackedfirstobjid As ObjectId
                                    Stackedfirstobjid = StackedobjId
                                    StackedObjectIDs.Remove(Stackedfirstobjid)
                                Next
                                AdjustStackedOptionForRotation(acTrans)
                                HyDrawCAD_AutoStack.AutoStack.StackSymAfterErase(StackedObjectIDs, StackedOption)
                            End If
                        End If
                        If Not RegenEnvelope Is Nothing Then
                            If RegenEnvelope.Count > 0 Then
                                ' Envelopes that lost a port are regenerated once each, after the
                                ' cleanup.
                                For Each regenEnv As ObjectId In RegenEnvelope.Values
                                    If Not regenEnv.IsNull Then
                                        HyDrawCAD_CommonFunction.CCommand.RegenerateEnvelope(regenEnv)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Commit is reached only when every step finished without an uncaught
                    ' exception.
                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Acts only for PASTECLIP, MOVE, GRIP_STRETCH and DROPGEOM.
    ''' </summary>
    Private Sub CommandEndedModifiedConText(acTrans As Transaction, oCommandName As String)
        Try
            'Code comes here only for Move / Grip stretch 
            If oCommandName.ToUpperInvariant = "PASTECLIP" Or oCommandName.ToUpperInvariant = "MOVE" Or _
                oCommandName.ToUpperInvariant = "GRIP_STRETCH" Or oCommandName.ToUpperInvariant = "DROPGEOM" Then
                Dim symblProp As HyDrawCAD_Connections.ConnectionProperties = New HyDrawCAD_Connections.ConnectionProperties(oDocument)
                ' IntersectWith takes these two pointer arguments; zero is passed for both.
                Dim nValue As IntPtr = 0
                Dim nGSMARKValue As IntPtr = 0
                ' Each modified display text is checked against its own connection line. If they
                ' cross, a background mask with scale factor 1.1 is turned on and the text is
                ' drawn on top, so the line does not show through. If they do not cross, the mask
                ' is turned off. Either way the text's xdata is then refreshed.
                For Each oConTextId As ObjectId In ModifiedConText
                    Dim oConText As Autodesk.AutoCAD.DatabaseServices.MText = acTrans.GetObject(oConTextId, OpenMode.ForWrite)
                    Dim lineID As ObjectId = GetObjectIDFromHandle(symblProp.GetLineHandleOfDispText(oConText))
                    ' A plain MText moved along has no line and is left as it is.
                    If lineID.IsNull Then Continue For
                    Dim oConLine As Polyline = acTrans.GetObject(lineID, OpenMode.ForRead)
                    Dim pPtrCollection As Point3dCollection = New Point3dCollection()
                    oConLine.IntersectWith(oConText, Intersect.OnBothOperands, pPtrCollection, nValue, nGSMARKValue)
                    If pPtrCollection.Count > 0 Then
                        oConText.UseBackgroundColor = True
                        oConText.BackgroundFill = True
                        oConText.BackgroundScaleFactor = 1.1
                        ChangeDrawOrderForMasking(acTrans, oConText)
                    Else
                        oConText.UseBackgroundColor = False
                        oConText.BackgroundFill = False
                    End If
                    symblProp.InsertTextModifiedXData(oConText, acTrans)
                    oConText.DowngradeOpen()
                    oConText.Dispose()
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ChangeDrawOrderForMasking(ByVal tr As Transaction, ByVal oText As Autodesk.AutoCAD.DatabaseServices.MText)
        Try
            ' The draw order table belongs to whichever block owns the text, model space or
            ' another.
            Dim curSpace As BlockTableRecord = TryCast(tr.GetObject(oText.BlockId, OpenMode.ForRead), BlockTableRecord)
            Dim drawOrder As DrawOrderTable = TryCast(tr.GetObject(curSpace.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
            Dim ids As ObjectIdCollection = New ObjectIdCollection()
            ids.Add(oText.ObjectId)
            ' Moving the text to the top of that block's draw order puts its mask over the
            ' connection line.
            drawOrder.MoveToTop(ids)
            drawOrder.DowngradeOpen()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CommandEndedModeifiedConnection(acTrans As Transaction, oCommandName As String)
        Dim oEntity As Entity = Nothing
        Dim oConBlockIdobject As ObjectId = Nothing
        Try
            For Each acObjId As ObjectId In ModifiedConnection
                ' Erased connections, connections whose owner block is erased, and polylines that
                ' IsHyDrawConnector rejects are all skipped.
                If acObjId.IsErased Then Continue For
                oEntity = acTrans.GetObject(acObjId, OpenMode.ForRead)
                Try
                    If Not symbProp.IsHyDrawConnector(oEntity) Then
                        Continue For
                    End If
                    Dim Conlin As Polyline
                    Conlin = oEntity
                    oConBlockIdobject = oEntity.BlockId
                    If oConBlockIdobject.IsErased Then Continue For
                    If oCommandName.ToUpperInvariant = "MOVE" Or oCommandName.ToUpperInvariant = "GRIP_STRETCH" Or _
                        oCommandName.ToUpperInvariant() = "DROPGEOM" Then
                        ' The start point recorded at first open gives the displacement. For
                        ' example, recorded (10,5) and current (12,8) give (2,3), which moves the
                        ' design-note icon and the display texts. A connection with no recorded
                        ' point makes this lookup throw, and the inner Catch skips it.
                        Dim prevPtPoint As Point3d = PreviousPolyLinePosDict(acObjId)
                        Dim matrix3dobj As Matrix3d = Matrix3d.Displacement(prevPtPoint.GetVectorTo(Conlin.StartPoint))
                        HyDrawCAD_DesignNote.HelperClass.RelocateDesignNoteIcon(acTrans, Conlin, matrix3dobj, False)

                        Dim SymblProp As HyDrawCAD_Connections.ConnectionProperties = New HyDrawCAD_Connections.ConnectionProperties(oDocument)
                        Dim UpdateSart As Boolean = True
                        Dim UpdateEnd As Boolean = True
                        Dim ConInfoDispMtextObjId As ObjectId = GetObjectIDFromHandle(SymblProp.GetHandleOfDisplayText(Conlin))
                        Dim ConInfoDispMtextObjId2 As ObjectId = GetObjectIDFromHandle(SymblProp.GetOtherSideDisplayTextHandle(ConInfoDispMtextObjId))
                        ' Display texts that were in the implied selection are excluded from
                        ' relocation. The text found from the line controls UpdateSart, and its
                        ' other-side text controls UpdateEnd.
                        If VariablesNFunctions.ImpliedSelectedObjIDs.Contains(ConInfoDispMtextObjId) Then
                            UpdateSart = False
                        End If
                        If VariablesNFunctions.ImpliedSelectedObjIDs.Contains(ConInfoDispMtextObjId2) Then
                            UpdateEnd = False
                        End If
                        SymblProp.UpdateLocationDisplayText(Conlin, acTrans, matrix3dobj, UpdateSart, UpdateEnd, Nothing)
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
            log("CommandEndedModeifiedConnection Exception")
        Finally
            ' The handler is detached and the recorded start points are dropped whether or not the
            ' loop failed.
            RemoveHandler oDocument.Database.ObjectOpenedForModify, AddressOf Db_ObjectOpenedForModify
            PreviousPolyLinePosDict = New Dictionary(Of ObjectId, Point3d)
        End Try
    End Sub

    Private Sub CommandEndedModeifiedSymbols(acTrans As Transaction, oCommandName As String)
        Try
            ' After EXPLODE or -BEDIT, MIRRTEXT gets back the value saved at explode start, and
            ' the handle references of the new entities in NewSymbols are updated. EXPLODE stops
            ' there.
            If oCommandName.ToUpperInvariant.Equals("EXPLODE") Or oCommandName.ToUpperInvariant.Equals("-BEDIT") Then
                Application.SetSystemVariable("MIRRTEXT", MirrTextVal)
                Dim ol As New HyDrawCAD_InsertSymbol.CInsertSymbol
                ol.UpdateExplodedChildEntitiesNewHAndleUpdated(NewSymbols)
                If oCommandName.ToUpperInvariant.Equals("EXPLODE") Then Exit Sub
            End If
            
            For Each acObjId As ObjectId In ModifiedSymbols
                Dim blkId As ObjectId = Nothing
                Dim oEntity As Entity = Nothing
                If acObjId.IsErased Then
                    Continue For
                End If
                oEntity = acTrans.GetObject(acObjId, OpenMode.ForRead)
                Try
                    ' Envelopes are polylines. On a move, the balloon displacement is read before
                    ' ReLocateEnvelopeBalloons moves the balloons, and that same matrix then moves
                    ' the design-note icon. Other commands, except EXPLODE, redraw the balloons
                    ' instead.
                    If symbProp.IsEnvelope(oEntity) Then
                        Dim oEnvBond As Polyline = oEntity
                        blkId = oEnvBond.BlockId
                        If blkId.IsErased Then Continue For
                        If oCommandName.ToUpperInvariant = "MOVE" Or oCommandName.ToUpperInvariant = "GRIP_STRETCH" Or _
                        oCommandName.ToUpperInvariant() = "DROPGEOM" Then
                            Dim matrix3dobj As Matrix3d = symbProp.GetItemIDBalloonDisplacement(acTrans, oEnvBond)
                            symbProp.ReLocateEnvelopeBalloons(acTrans, oEnvBond)
                            HyDrawCAD_DesignNote.HelperClass.RelocateDesignNoteIcon(acTrans, oEnvBond, matrix3dobj)
                        ElseIf Not oCommandName.ToUpperInvariant.Equals("EXPLODE") Then
                            symbProp.ReDrawEnvelopeBalloons(acTrans, oEnvBond, True)
                        End If
                    Else
                        Dim blkref As BlockReference = oEntity
                        blkId = blkref.BlockId
                        If blkId.IsErased Then Continue For
                        ' Moves and related commands relocate the items attached to the symbol.
                        ' Other commands reach the Else branch, which gives copied or modified
                        ' symbols their own block definition and redraws their balloons.
                        If oCommandName.ToUpperInvariant() = "MOVE" Or oCommandName.ToUpperInvariant = "GRIP_STRETCH" Or _
                            oCommandName.ToUpperInvariant() = "COPY" Or oCommandName.ToUpperInvariant() = "ALIGNSYMPORTS" Or _
                            oCommandName.ToUpperInvariant() = "DROPGEOM" Or ConnectionCommands.Contains(oCommandName) Then
                            ' Detached so that opening blocks for write below does not replace
                            ' PreviousBlkRefPosition with post-move positions.
                            RemoveHandler oDocument.Database.ObjectOpenedForModify, AddressOf Db_ObjectOpenedForModify
                            If PreviousBlkRefPosDict.ContainsKey(acObjId) Then PreviousBlkRefPosition = PreviousBlkRefPosDict(acObjId)
                            Dim matrix3dobj As New Matrix3d()
                            matrix3dobj = symbProp.GetItemIDBalloonDisplacement(acTrans, blkref)
                            ' These are the identity matrix and the all-zero matrix. When the
                            ' balloon displacement equals either one it carries no movement, so
                            ' the shift from the recorded pre-edit position is used instead. For
                            ' example, recorded (0,0,0) and current (5,2,0) give a shift of
                            ' (5,2,0).
                            Dim matrix3dobjNoChange As New Matrix3d(New Double(15) {1, 0F, 0F, 0.0, 0F, 1, 0F, 0.0, 0F, _
                                                                            0F, 1, 0.0, 0.0, 0.0, 0.0, 1.0})
                            Dim matrixForZeroElement As New Matrix3d(New Double(15) {})
                            If (matrix3dobj = matrix3dobjNoChange) Or (matrix3dobj = matrixForZeroElement) Then
                                matrix3dobj = Matrix3d.Displacement(PreviousBlkRefPosition.GetVectorTo(blkref.Position))
                            End If
                            symbProp.ReLocateSymbolsBalloons(acTrans, blkref)
                            '.........code for relocating terminator Start......*******....10 July 2013
                            If Not PreviousBlkRefPosition = blkref.Position Then
                                ' Nothing is relocated when the position is unchanged. A port
                                ' symbol moves its terminators and design note and regenerates its
                                ' envelope. Any other symbol also drags its stack and re-checks
                                ' its connections.
                                HyDrawCAD_CommonFunction.CCommand.RelocateSymbolTerminators(oDocument, acTrans, blkref.ObjectId.Handle, matrix3dobj, ModifiedSymbols)
                                If symbProp.IsPortSymbol(blkref) = True Then
                                    Dim envObjId As ObjectId = symbProp.GetEnvelopeFromPort(blkref)
                                    HyDrawCAD_CommonFunction.CCommand.RegenerateEnvelope(envObjId)
                                    HyDrawCAD_DesignNote.HelperClass.RelocateDesignNoteIcon(acTrans, blkref, matrix3dobj, True)
                                Else
                                    HyDrawCAD_DesignNote.HelperClass.RelocateDesignNoteIcon(acTrans, blkref, matrix3dobj, False)
                                    ' Grip-stretch, copy and align moves shift the symbol's stack
                                    ' members through GripMoveStackedSymbol. This is skipped if
                                    ' the symbol was already moved as a stack member or if the
                                    ' displacement is the identity.
                                    If Not AlreadyMovedSymbols.Contains(acObjId) And Not oCommandName.ToUpperInvariant() = "DROPGEOM" And _
                                        Not oCommandName.ToUpperInvariant() = "MOVE" And Not ConnectionCommands.Contains(oCommandName) Then
                                        If Not matrix3dobjNoChange = matrix3dobj Then
                                            HyDrawCAD_CommonFunction.CCommand.GripMoveStackedSymbol(acTrans, blkref, matrix3dobj)
                                        End If
                                    End If
                                    ' The first stacked symbol processed defines
                                    ' AlreadyMovedSymbols; IsStacked also overwrites StackedOption
                                    ' as it reads the data.
                                    If AlreadyMovedSymbols.Count = 0 Then
                                        AlreadyMovedSymbols = IsStacked(blkref)
                                    End If
                                    ' For MOVE and DROPGEOM, the stack members are shifted once
                                    ' per command by the same displacement, skipping any member
                                    ' that is itself in ModifiedSymbols. For example, in a stack
                                    ' A, B, C with only A moved, B and C follow by A's shift.
                                    If (oCommandName.ToUpperInvariant = "DROPGEOM" And StackDropGeomeAlreadyMoved = False) Or (oCommandName.ToUpperInvariant = "MOVE" And StackDropGeomeAlreadyMoved = False) Then
                                        StackDropGeomeAlreadyMoved = True
                                        For index As Integer = 0 To AlreadyMovedSymbols.Count - 1
                                            If Not ModifiedSymbols.Contains(AlreadyMovedSymbols(index)) Then
                                                HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(AlreadyMovedSymbols(index), matrix3dobj, acTrans)
                                            End If
                                        Next
                                    End If
                                    ' Connections at the moved symbol's ports are re-checked using
                                    ' a clone placed back at the old position.
                                    ConnectionSplitonMove(acTrans, blkref)
                                End If
                            End If
                            ' Cleared after each symbol is handled.
                            PreviousBlkRefPosition = New Point3d()
                        Else
                            ' A subsystem whose definition has references gets a private copy of
                            ' that definition. The definition is written out with Wblock and
                            ' inserted back as a new one, the reference is pointed at it, and the
                            ' new definition is renamed to a fresh GUID so its name is unique. The
                            ' children then get their original-handle xdata refreshed and their
                            ' balloons redrawn.
                            If symbProp.IsValidSubSystem(blkref) Then
                                Dim blkTblRec As BlockTableRecord = acTrans.GetObject(blkref.BlockTableRecord, OpenMode.ForRead)
                                'If a symbol is copied or modified inside of a subsystem then it should not relocate its original design note.
                                If blkTblRec.GetBlockReferenceIds(True, False).Count > 0 Then
                                    Dim db As Database = oDocument.Database.Wblock(blkTblRec.ObjectId)
                                    Dim blockId As ObjectId = oDocument.Database.Insert(String.Empty, db, True)
                                    blkref.UpgradeOpen()
                                    blkref.BlockTableRecord = blockId
                                    blkref.DowngradeOpen()
                                    blkTblRec = acTrans.GetObject(blockId, OpenMode.ForWrite)
                                    blkTblRec.Name = Guid.NewGuid().ToString()
                                    db.Dispose()
                                End If
                                UpdateOriginalHandleofEachChild(blkref)
                                symbProp.ReDrawSymbolsBalloons(acTrans, blkref)
                            ElseIf symbProp.IsValidSymbol(blkref) Then
                                ' Jumping references keep their definition and balloons untouched.
                                ' Other symbols get the same private-definition treatment,
                                ' followed by a balloon redraw.
                                If Not symbProp.IsHyDrawJumpingReference(oEntity) Then
                                    Dim blkTblRec As BlockTableRecord = acTrans.GetObject(blkref.BlockTableRecord, OpenMode.ForRead)
                                    'If a symbol is copied or modified inside of a subsystem then it should not relocate its original design note.
                                    If blkTblRec.GetBlockReferenceIds(True, False).Count > 0 Then
                                        Dim db As Database = oDocument.Database.Wblock(blkTblRec.ObjectId)
                                        Dim blockId As ObjectId = oDocument.Database.Insert(String.Empty, db, True)
                                        blkref.UpgradeOpen()
                                        blkref.BlockTableRecord = blockId
                                        blkref.DowngradeOpen()
                                        blkTblRec = acTrans.GetObject(blockId, OpenMode.ForWrite)
                                        blkTblRec.Name = Guid.NewGuid().ToString()
                                        db.Dispose()
                                    End If
                                    symbProp.CommandInProgress = oCommandName.ToUpperInvariant()
                                    symbProp.ReDrawSymbolsBalloons(acTrans, blkref, False, False)
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AdjustStackedOptionForRotation(acTrans As Transaction)
        Dim StckedRot As Integer = 0
        Try
            ' The rotation comes from the first 16-bit integer item (group 1070) in the
            ' FlipAndRotate xdata of the first surviving stacked symbol that has that xdata.
            For Each StackedSymbol As Object In StackedObjectIDs
                Dim Stackdfirstobjid As ObjectId
                Stackdfirstobjid = StackedSymbol
                If Stackdfirstobjid.IsErased Then Continue For
                Dim blkref As BlockReference = acTrans.GetObject(Stackdfirstobjid, OpenMode.ForRead)
                Dim reBuf As ResultBuffer = blkref.GetXDataForApplication("FlipAndRotate")
                If Not reBuf Is Nothing Then
                    Dim rbe As ResultBufferEnumerator = reBuf.GetEnumerator()
                    While rbe.MoveNext()
                        Dim typeValue As TypedValue = rbe.Current
                        If (typeValue.TypeCode.ToString.Equals("1070")) Then
                            StckedRot = typeValue.Value
                            Exit While
                        End If
                    End While
                    Exit For
                End If
            Next
            ' An odd rotation value swaps options 1 and 3, and 2 and 4. For example, option 1 with
            ' rotation 3 (3 Mod 2 = 1) becomes 3, while rotation 2 keeps it at 1. Any other option
            ' value is left unchanged.
            If StackedOption = 1 And (StckedRot Mod 2) = 1 Then
                StackedOption = 3
            ElseIf StackedOption = 2 And (StckedRot Mod 2) = 1 Then
                StackedOption = 4
            ElseIf StackedOption = 3 And (StckedRot Mod 2) = 1 Then
                StackedOption = 1
            ElseIf StackedOption = 4 And (StckedRot Mod 2) = 1 Then
                StackedOption = 2
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Function IsStacked(ByVal oEntity As BlockReference) As ObjectIdCollection
        Dim oStkObjId As New ObjectIdCollection
        Dim i As Integer
        ' StackData holds each member's handle as decimal text in 1000 groups, which are turned
        ' back into ids through Handle. The 1070 group is the stack option and is stored in
        ' StackedOption as a side effect, so each call overwrites the option read before.
        Dim reBuf As ResultBuffer = oEntity.GetXDataForApplication("StackData")
        If Not reBuf Is Nothing Then
            Dim rbe As ResultBufferEnumerator = reBuf.GetEnumerator()
            While rbe.MoveNext()
                Dim typeValue As TypedValue = rbe.Current
                If typeValue.TypeCode.ToString.Equals("1000") Then
                    oStkObjId.Add(oDocument.Database.GetObjectId(False, New Handle(CLng(typeValue.Value)), i))
                ElseIf typeValue.TypeCode.ToString.Equals("1070") Then
                    StackedOption = CInt(typeValue.Value)
                End If
            End While
        End If
        Return oStkObjId
    End Function

    Private Function OrificeDiscParentSymbol(ByVal blkref As BlockReference) As Boolean
        ' The third item of the OrificeDisk xdata is a flag, placed after the application name and
        ' the partner handle. As written by UpdateHandleofOrificeAndSymbolInCopy, it is 0 on the
        ' parent symbol, which is what this test detects.
        Dim reBuf As ResultBuffer = blkref.GetXDataForApplication("OrificeDisk")
        If Not reBuf Is Nothing Then
            Dim oOrificeDiameter As String = (reBuf.AsArray(2).Value)
            If CDbl(oOrificeDiameter) = 0 Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Function ISOrificeDisc(ByVal blkref As BlockReference) As Boolean
        ' Same xdata as above; a flag of 1 marks the disc.
        Dim reBuf As ResultBuffer = blkref.GetXDataForApplication("OrificeDisk")
        If Not reBuf Is Nothing Then
            Dim oOrificeDiameter As String = (reBuf.AsArray(2).Value)
            If CDbl(oOrificeDiameter) = 1 Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Sub UpdateHandleofOrificeAndSymbolInCopy(ByVal actrans As Transaction, ByVal SymbolBlkref As BlockReference)
        Try
            ' Only a copied parent symbol is processed. The connection line near it is located
            ' using a diameter chosen by drawing unit, new objects crossing the resulting point
            ' are searched, and any copied disc among them is cross-linked with this symbol.
            If OrificeDiscParentSymbol(SymbolBlkref) Then
                Dim drgSettimgs As Settings = CUtility.ReadData(oDocument)
                Dim dia As Double
                If drgSettimgs.DrawingUnit = HyDrawCAD2022_Utility.Settings.EnumUnitType.InchPound Then
                    dia = 1.76
                Else
                    dia = 0.08
                End If
                Dim Handleofconline As String = String.Empty
                If symbProp Is Nothing Then
                    symbProp = New HyDrawCAD_InsertSymbol.SymbolProperty(oDocument)
                End If
                Dim IsPort As Boolean = symbProp.IsPortSymbol(SymbolBlkref)
                Dim ObjHyDrawOrificeGauge As New HyDrawCAD_InsertOrificeGauge.InsertOrificeDisk()
                Dim BasePoint As Point3d = ObjHyDrawOrificeGauge.GetConnectedLineWithAllignment(actrans, oDocument, SymbolBlkref, dia, Handleofconline, IsPort)
                Dim ohydrawFun As New HyDrawCAD_CommonFunction.CCommand()
                Dim oNewSymbols As ObjectIdCollection = ohydrawFun.SelectPolygonCrossing(BasePoint)
                For Each NewObjID As ObjectId In oNewSymbols
                    If NewSymbols.Contains(NewObjID) Then
                        Dim oEntity As Entity = actrans.GetObject(NewObjID, OpenMode.ForRead)
                        If TypeOf oEntity Is BlockReference Then
                            If ISOrificeDisc(oEntity) Then
                                ' The disc gets the symbol's handle with flag 1, and the symbol
                                ' gets the disc's handle with flag 0. These links replace the ones
                                ' copied from the originals, and only copies found in NewSymbols
                                ' are linked.
                                Dim resBuff As New ResultBuffer()
                                resBuff.Add(New TypedValue(1001, "OrificeDisk"))
                                resBuff.Add(New TypedValue(1000, SymbolBlkref.Handle.Value))
                                resBuff.Add(New TypedValue(1040, 1))
                                oEntity.UpgradeOpen()
                                oEntity.XData = resBuff
                                resBuff = New ResultBuffer()
                                resBuff.Add(New TypedValue(1001, "OrificeDisk"))
                                resBuff.Add(New TypedValue(1000, oEntity.ObjectId.Handle.Value))
                                resBuff.Add(New TypedValue(1040, 0))
                                SymbolBlkref.UpgradeOpen()
                                SymbolBlkref.XData = resBuff
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateHandleofTerminatorAndSymbolInCopy(ByVal actrans As Transaction, ByVal terminatorBlkref As BlockReference)
        Try
            ' For drop geom symbol inside subsystem with terminator that has a cover on top of it
            ' New instance of HyDrawProperty class is initializing in case if the initialization is being
            ' done in module (as in case of drop geom) and new instance is not initializing because 
            ' initialization is being done in the constructor of the class (as in case of handler)
            If symbProp Is Nothing Then
                symbProp = New HyDrawCAD_InsertSymbol.SymbolProperty(oDocument)
            End If
            ' Copies of subsystems that cross the terminator are searched. Inside each copy, the
            ' first PORT reference whose extents touch the terminator links the terminator to that
            ' subsystem and port, and the method returns at that point.
            Dim ohydrawFun As New HyDrawCAD_CommonFunction.CCommand()
            Dim oNewSymbols As ObjectIdCollection = ohydrawFun.SelectPolygonCrossing(terminatorBlkref.ObjectId)
            For Each NewObjID As ObjectId In oNewSymbols
                If NewSymbols.Contains(NewObjID) Then
                    Dim oEntity As Entity = actrans.GetObject(NewObjID, OpenMode.ForRead)
                    If TypeOf oEntity Is BlockReference Then
                        Dim SymbolRecord As BlockReference = CType(oEntity, BlockReference)
                        Dim br As BlockTableRecord = actrans.GetObject(SymbolRecord.BlockTableRecord, _
                                                            OpenMode.ForWrite)
                        ' Loops thourg entity
                        For Each objId As ObjectId In br
                            ' Opens object id for read
                            Dim oblockEntity As DBObject = actrans.GetObject(objId, OpenMode.ForRead)
                            ' If sub object is block reference
                            If TypeOf oblockEntity Is BlockReference Then
                                Dim blkRefEntity As BlockReference = CType(oblockEntity, BlockReference)
                                Dim name As String = ""
                                If blkRefEntity.IsDynamicBlock = True Then
                                    Dim blk As BlockTableRecord = actrans.GetObject(blkRefEntity.DynamicBlockTableRecord, OpenMode.ForRead)
                                    name = blk.Name
                                Else
                                    name = blkRefEntity.Name
                                End If
                                'If PORT then update XDATA of subsystem port and relocate design note.
                                If name.ToUpperInvariant = "PORT" Then '' PORT BLOCK NAME IS HARD CODED
                                    ' The rectangle is built from the port's extents in
                                    ' block-definition coordinates and then moved into drawing
                                    ' space with the subsystem's BlockTransform. For example,
                                    ' extents (0,0)-(2,1) give vertices (0,0), (2,0), (2,1), (0,1)
                                    ' and back to (0,0).
                                    Dim maxPoint As Point3d = blkRefEntity.GeometricExtents.MaxPoint
                                    Dim minPoint As Point3d = blkRefEntity.GeometricExtents.MinPoint
                                    Dim envPoly As Polyline = New Polyline()
                                    envPoly.AddVertexAt(0, New Point2d(minPoint.X, minPoint.Y), 0, 0, 0)
                                    envPoly.AddVertexAt(1, New Point2d(maxPoint.X, minPoint.Y), 0, 0, 0)
                                    envPoly.AddVertexAt(2, New Point2d(maxPoint.X, maxPoint.Y), 0, 0, 0)
                                    envPoly.AddVertexAt(3, New Point2d(minPoint.X, maxPoint.Y), 0, 0, 0)
                                    ' fifth point is assigned at the end to close the polyline
                                    envPoly.AddVertexAt(4, New Point2d(minPoint.X, minPoint.Y), 0, 0, 0)
                                    ' sets block transformation into polyline
                                    envPoly.TransformBy(SymbolRecord.BlockTransform)

                                    Dim intlineValue As IntPtr = 0
                                    Dim nGSMARKValue As IntPtr = 0
                                    Dim lnColObjIdPrt As New Point3dCollection
                                    terminatorBlkref.IntersectWith(envPoly, Intersect.OnBothOperands, lnColObjIdPrt, intlineValue, nGSMARKValue)
                                    If lnColObjIdPrt.Count > 0 Then
                                        terminatorBlkref.UpgradeOpen()
                                        ohydrawFun.AddXdataToTerminator(actrans, terminatorBlkref, CStr(NewObjID.Handle.Value), CStr(blkRefEntity.Handle.Value))
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CommandEndedNewSymbols(acTrans As Transaction, oCommandName As String)
        ' Two maps are filled by the loop and combined after it. OriginalUniqueIDHashTable maps an
        ' original connection handle to its copied connection handle. NewHandleHashTable maps a
        ' new block handle to the connection handle held in its JumpingReference xdata.
        Dim OriginalUniqueIDHashTable As New Dictionary(Of String, String)()
        Dim NewHandleHashTable As New Dictionary(Of String, String)()
        Dim UniqueIdNewHandle As New Dictionary(Of String, String)()
        For Each acObjId As ObjectId In NewSymbols
            Dim oEntity As Entity = Nothing
            If acObjId.IsErased Then
                Continue For
            End If
            oEntity = acTrans.GetObject(acObjId, OpenMode.ForRead)
            Try
                symbProp.CommandInProgress = oCommandName
                'Delete balloons copied from copied symbol
                If CommandstoHandle.Contains("PASTECLIP") Or CommandstoHandle.Contains("MIRROR") Then
                    Dim reBuf As ResultBuffer = oEntity.GetXDataForApplication("HyDrawBalloon")
                    If Not reBuf Is Nothing Then
                        oEntity.UpgradeOpen()
                        oEntity.Erase()
                    End If
                End If
                If TypeOf (oEntity) Is BlockReference Then
                    '' Updates Handle Of Orifice And symbol In Copy Of Orifice and Symbol
                    UpdateHandleofOrificeAndSymbolInCopy(acTrans, CType(oEntity, BlockReference))
                    Dim blkref As BlockReference = oEntity
                    '' Updates Handle Of Terminator And symbol In Copy Of Orifice and Symbol
                    Dim oBlockName As String = blkref.BlockName
                    If symbProp.IsHyDrawTerminator(blkref) Then
                        UpdateHandleofTerminatorAndSymbolInCopy(acTrans, CType(oEntity, BlockReference))
                    End If

                    ' Subsystems only get their balloons redrawn. Other symbols first have free
                    ' ports near connections reconnected, then have their balloons redrawn unless
                    ' they are jumping references.
                    If Not symbProp.IsHyDrawTerminator(blkref) Then
                        If symbProp.IsValidSymbol(blkref) Then
                            If symbProp.IsValidSubSystem(blkref) Then
                                symbProp.ReDrawSymbolsBalloons(acTrans, blkref, False, True)
                            Else
                                HyDrawCAD_CommonFunction.CCommand.IsSymbolPortConnected(blkref.ObjectId, ConnectionLines, FreeCollinearPorts)
                                If FreeCollinearPorts.Count > 0 Then
                                    HyDrawCAD_CommonFunction.CCommand.UpdateConnectionNearSymbol(oDocument, blkref.ObjectId, ConnectionLines, FreeCollinearPorts)
                                End If
                                If Not symbProp.IsHyDrawJumpingReference(oEntity) Then
                                    symbProp.ReDrawSymbolsBalloons(acTrans, blkref, False, False)
                                End If
                            End If
                        End If
                    End If
                    ' Port envelope data is rebuilt only when more than three objects were
                    ' appended. After that, the copied stack xdata is deleted so the copy does not
                    ' join the original's stack.
                    If NewSymbols.Count > 3 Then
                        If symbProp.IsPortSymbol(oEntity) = True Then
                            UpdateCopiedPortData(blkref, oDocument, acTrans)
                        End If
                    End If
                    'Delete the copied stack XDATA
                    HyDrawCAD_CommonFunction.CCommand.DeleteStackXData(oEntity)
                    'copied symbol of design Note entity needs to be erased .All other copied symbol have xdata of design note.
                    If IsDesignNoteEntity(blkref) Then
                        oEntity.UpgradeOpen()
                        oEntity.Erase()
                        Continue For
                    Else
                        ' Design-note data carried over in the xdata is saved again under the new
                        ' id.
                        Dim designNoteData As String = symbProp.ReadDesignNote(oEntity)
                        If designNoteData <> "" Then
                            symbProp.SaveDesignNote(oEntity.ObjectId, designNoteData)
                        End If
                    End If

                    ' For model-space copies, the connection handle from the JumpingReference
                    ' xdata is paired with the new handle. A definition still shared with other
                    ' references is replaced by a private, GUID-named copy, as in
                    ' CommandEndedModeifiedSymbols.
                    If oEntity.BlockName = "*Model_Space" Then
                        If Not symbProp.IsHyDrawJumpingReference(oEntity) Then
                            Dim oBlkHandle2 As String = GetConnectionHandleFromJumpingReference(oEntity)
                            If oBlkHandle2 IsNot Nothing Then NewHandleHashTable.Add(CStr(oEntity.Handle.Value), CStr(oBlkHandle2))
                            Dim blkref2 As BlockReference = acTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead)
                            Dim blkTblRec As BlockTableRecord = acTrans.GetObject(blkref2.BlockTableRecord, OpenMode.ForRead)
                            'If a symbol is copied or modified inside of a subsystem then it should not relocate its original design note.
                            If blkTblRec.GetBlockReferenceIds(True, False).Count > 0 Then
                                Dim db As Database = oDocument.Database.Wblock(blkTblRec.ObjectId)
                                Dim blockId As ObjectId = oDocument.Database.Insert(String.Empty, db, True)
                                blkref2.UpgradeOpen()
                                blkref2.BlockTableRecord = blockId
                                blkref2.DowngradeOpen()
                                blkTblRec = acTrans.GetObject(blockId, OpenMode.ForWrite)
                                blkTblRec.Name = Guid.NewGuid().ToString()
                                db.Dispose()
                            End If
                        End If
                    End If
                ElseIf TypeOf (oEntity) Is Polyline Then
                    If symbProp.IsHyDrawConnector(oEntity) Then
                        Dim CopiedConndesgnNote As String = symbProp.ReadDesignNote(oEntity)
                        If Not CopiedConndesgnNote = "" Then
                            symbProp.SaveDesignNote(oEntity.ObjectId, CopiedConndesgnNote)
                        End If
                        ' Display texts are rebuilt only for COPY and PASTECLIP; the command name
                        ' is compared case-sensitively here.
                        If oCommandName.Equals("PASTECLIP") Or oCommandName.Equals("COPY") Then
                            CopyConDisplayText(oEntity, acTrans)
                        End If
                        If oEntity.BlockName = "*Model_Space" Then
                            Dim oldBlkHandle As String
                            ' The original connection's handle is recovered through the jumping
                            ' reference at the line's end, so copied references can be matched to
                            ' this copy after the loop.
                            oldBlkHandle = GetOldConnectionfromNewConnection(acTrans, oEntity)
                            If Not oldBlkHandle = Nothing Then
                                OriginalUniqueIDHashTable.Add(CStr(oldBlkHandle), CStr(oEntity.Handle.Value))
                            End If
                        End If
                    ElseIf symbProp.IsEnvelope(oEntity) Then
                        ' Copied envelopes get their item-id texts, balloons and design notes
                        ' rebuilt.
                        Dim OriginalUniqueId As String = oEntity.BlockName
                        NewSymbolEnvelopeHandle(acTrans, oEntity)
                    End If
                End If

            Catch ex As Exception
            End Try
        Next
        Dim oConObj As HyDrawCAD_JumpingReferance.ClsJumpingReferance = New HyDrawCAD_JumpingReferance.ClsJumpingReferance()
        ' Each copied jumping reference is pointed at the copy of its connection when that
        ' connection was copied too, and at the original connection otherwise. For example,
        ' reference copy 500 linked to connection 300, with 300 copied to 600, gives
        ' CopyJumpingReference("500", "600"). Keys(i) and Values(i) pair up because both views
        ' enumerate in the same order.
        For i As Integer = 0 To NewHandleHashTable.Count - 1
            If OriginalUniqueIDHashTable.ContainsKey(NewHandleHashTable.Values(i)) = True Then
                oConObj.CopyJumpingReference(NewHandleHashTable.Keys(i), OriginalUniqueIDHashTable.Item(NewHandleHashTable.Values(i)))
            Else
                oConObj.CopyJumpingReference(NewHandleHashTable.Keys(i), NewHandleHashTable.Values(i))
            End If
        Next
        '' Delete Copied Display Text From Connection Line
        If oCommandName.Equals("PASTECLIP") Or oCommandName.Equals("COPY") Then
            ' Copied connection texts that no new line claimed are erased last.
            DeleteCopiedDisplayTextConLine(acTrans)
        End If
    End Sub

    Private Function GetOldConnectionfromNewConnection(ByVal acTrans As Transaction, ByVal NewConnection As Polyline) As String
        Dim strConOBJ As String
        strConOBJ = ""
        Try
            ' The connection's JumpingReference xdata holds XML, and its last EndPointHandle names
            ' the block at the line's end. The method returns the seventh item of that block's own
            ' JumpingReference xdata, counting the application name as the first; every other case
            ' returns Nothing.
            Dim reBufOJR As ResultBuffer = NewConnection.GetXDataForApplication("JumpingReference")
            Dim strBufOJR As String = GetStrFromBuffer(reBufOJR)
            If Not strBufOJR = "" Then
                Dim xmldocOJR As XDocument = XDocument.Parse(strBufOJR)
                Dim EndHandleHdlOJR As String = xmldocOJR.Descendants("EndPointHandle")(xmldocOJR.Descendants("EndPointHandle").Count - 1).Value
                Dim oBlkhandleOJR As Entity = CType(acTrans.GetObject(GetObjectIDFromHandle(EndHandleHdlOJR), OpenMode.ForRead), Entity)
                If TypeOf (oBlkhandleOJR) Is BlockReference Then
                    Dim reBufxBLOCKOJR As ResultBuffer = oBlkhandleOJR.GetXDataForApplication("JumpingReference")
                    If Not reBufxBLOCKOJR Is Nothing Then
                        Dim count As Integer = 0
                        Dim rbeOJR As ResultBufferEnumerator = reBufxBLOCKOJR.GetEnumerator()
                        While rbeOJR.MoveNext()
                            count = count + 1
                            If count = 7 Then
                                strConOBJ = rbeOJR.Current.Value
                                GetOldConnectionfromNewConnection = strConOBJ
                                Return GetOldConnectionfromNewConnection
                            End If
                        End While
                    End If
                End If
            End If
            GetOldConnectionfromNewConnection = Nothing
            Return GetOldConnectionfromNewConnection
        Catch EX1 As Exception
        End Try
        Return GetOldConnectionfromNewConnection
    End Function

    Private Function GetConnectionHandleFromJumpingReference(ByVal acEntity As Entity) As String
        Dim reBuf As ResultBuffer = acEntity.GetXDataForApplication("JumpingReference")
        If Not reBuf Is Nothing Then
            Dim i As Integer = 0
            Dim rbe As ResultBufferEnumerator = reBuf.GetEnumerator()
            ' Items are counted from 1 with the application name as the first, so i = 7 is the
            ' seventh item. The result is Nothing when the xdata is absent or has fewer items.
            While rbe.MoveNext()
                Dim typeValue As TypedValue = rbe.Current
                i = i + 1
                Try
                    'if jumping reference then return connection handle
                    If i = 7 Then 'EndPointHandle
                        Return typeValue.Value.ToString()
                    End If
                Catch
                End Try
            End While
        End If
        Return Nothing
    End Function

    Private Function IsDesignNoteEntity(ByVal BlkRef As BlockReference) As Boolean
        ' A design-note entity has HyDrawDesignNotes xdata but no DesignNoteIconToEntity link. An
        ' entity with both, or with neither, does not count.
        Dim reBuf As ResultBuffer = BlkRef.GetXDataForApplication("HyDrawDesignNotes")
        If Not reBuf Is Nothing Then
            reBuf = BlkRef.GetXDataForApplication("DesignNoteIconToEntity")
            If reBuf Is Nothing Then
                Return True
            End If
        End If
        Return False
    End Function


    Private Sub CopyConDisplayText(ByVal oEntity As Entity, ByVal acTrans As Transaction)
        Try
            Dim hlen As Double = 0.5
            ' Only model-space connections are handled. With no display-text handle on the line,
            ' the old DBText scheme is used. Otherwise the line that owns the referenced text
            ' serves as the source, and if resolving or copying throws, texts are matched
            ' geometrically by CopyConDispTextOtherDrawing. Any success re-registers the line with
            ' the active system.
            If oEntity.BlockName.Equals("*Model_Space") Then
                Dim symblProp As HyDrawCAD_Connections.ConnectionProperties = New HyDrawCAD_Connections.ConnectionProperties(oDocument)
                Dim isOldConnGrouy As Boolean = False
                Dim textOBJId As ObjectId = GetObjectIDFromHandle(symblProp.GetHandleOfDisplayText(CType(oEntity, Polyline)))
                If textOBJId.IsNull Then
                    isOldConnGrouy = CopyOldConnectionDisplayText(oEntity, acTrans, symblProp)
                Else
                    Try
                        Dim ConLineObjId As ObjectId = GetObjectIDFromHandle(symblProp.GetLineHandleOfDispText(textOBJId, acTrans))
                        Dim CopiedLine As Polyline = CType(acTrans.GetObject(ConLineObjId, OpenMode.ForRead), Polyline)
                        isOldConnGrouy = CopyDispText(CopiedLine, CType(oEntity, Polyline), acTrans, symblProp)
                    Catch ex As Exception
                        CopyConDispTextOtherDrawing(acTrans, CType(oEntity, Polyline), symblProp)
                        isOldConnGrouy = True
                    End Try
                End If
                If isOldConnGrouy Then
                    HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntity.ObjectId)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Function CopyConDispTextOtherDrawing(ByVal acTrans As Transaction, ByVal oEntity As Polyline, ByVal oconProp As HyDrawCAD_Connections.ConnectionProperties) As Boolean
        Dim varPntvalue As IntPtr = 0
        Dim varGsmtValue As IntPtr = 0
        Dim ClearPrevFlag As Boolean = False
        ' The loop walks backwards because claimed ids are removed from the list inside it. A
        ' copied MText with HyDrawConText xdata that crosses the new line becomes that line's
        ' display text.
        For index As Integer = oNewSymbolsAttrConLine.Count - 1 To 0 Step -1
            Dim oTextObjId As ObjectId = oNewSymbolsAttrConLine(index)
            If oTextObjId.IsErased Then
                Continue For
            End If
            Dim oEntityConText As Entity = acTrans.GetObject(oTextObjId, OpenMode.ForRead)
            If TypeOf oEntityConText Is MText Then
                Dim MText As MText = DirectCast(oEntityConText, MText)
                Dim objResBuff As ResultBuffer = MText.GetXDataForApplication("HyDrawConText")
                If Not objResBuff Is Nothing Then
                    Dim varPnt3d As New Point3dCollection()
                    oEntity.IntersectWith(MText, Intersect.OnBothOperands, varPnt3d, varPntvalue, varGsmtValue)
                    If varPnt3d.Count > 0 Then
                        oconProp.AddConXdataToDisplayText(acTrans, MText, oEntity)
                        oconProp.AddDisplayTextHandleinConLine(oEntity, MText.ObjectId.Handle.Value.ToString)
                        oNewSymbolsAttrConLine.Remove(oTextObjId)
                        ClearPrevFlag = True
                    End If
                End If
            End If
        Next
        ' If no text crossed the line, its stale text handles are removed and a fresh label is
        ' shown from its ItemID.
        If Not ClearPrevFlag Then
            oconProp.RemoveAllDisplayTextHandlesFromLine(oEntity)
            Dim itemId As String = oconProp.GetPropValue(acTrans, oEntity, "ItemID", "InternalProperties")
            oconProp.ShowLabelValue(oEntity.ObjectId, itemId)
        End If
    End Function

    Private Function CopyOldConnectionDisplayText(ByVal Conline As Polyline, ByVal acTrans As Transaction, ByVal oconProp As HyDrawCAD_Connections.ConnectionProperties) As Boolean
        Try
            ' Old-style connections keep DBText display texts. Both the new line and the line
            ' found from its first text handle are refreshed; Collection items are 1-based.
            Dim TextHandleList As Microsoft.VisualBasic.Collection = oconProp.GetDisplayTextHandlesOld(Conline)
            If TextHandleList.Count > 0 Then
                oconProp.RefreshDisplayText(Conline.ObjectId)
                Dim dispTextObj As DBText = CType(acTrans.GetObject(GetObjectIDFromHandle(CType(TextHandleList.Item(1), String)), OpenMode.ForRead), DBText)
                Dim ConLineObjId3 As ObjectId = GetObjectIDFromHandle(oconProp.GetLineHandleOfDispTextOLD(dispTextObj))
                oconProp.RefreshDisplayText(ConLineObjId3)
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Private Function CopyDispText(ByVal CopiedLine As Polyline, ByVal NewLine As Polyline, ByVal acTrans As Transaction, ByVal oConnection As HyDrawCAD_Connections.ConnectionProperties) As Boolean
        ' The new line's copied text handles are cleared, a label is shown from the source line's
        ' ItemID, and the source text's HyDrawConTextVisible xdata is put on the new text. Setting
        ' XData replaces only the data of the application named in the buffer.
        Try
            'If displaytext is cloned due to existing display text.
            oConnection.RemoveAllDisplayTextHandlesFromLine(NewLine)
            Dim itemId As String = oConnection.GetPropValue(acTrans, CopiedLine, "ItemID", "InternalProperties")
            oConnection.ShowLabelValue(NewLine.ObjectId, itemId)
            'If multile visibility exists for ConText in Copy then 
            Dim oDispTextHandle As String = oConnection.GetHandleOfDisplayText(CopiedLine)
            Dim oMTextC As MText = CType(acTrans.GetObject(GetObjectIDFromHandle(oDispTextHandle), OpenMode.ForRead), MText)
            Dim rb As ResultBuffer = oMTextC.GetXDataForApplication("HyDrawConTextVisible")
            oDispTextHandle = oConnection.GetHandleOfDisplayText(NewLine)
            Dim oMTextN As MText = CType(acTrans.GetObject(GetObjectIDFromHandle(oDispTextHandle), OpenMode.ForRead), MText)
            oMTextN.XData = rb
            oConnection.RefreshDisplayText(NewLine.ObjectId)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub DeleteCopiedDisplayTextConLine(ByVal acTrans As Transaction)
        ' Runs after all connections have been processed, so only copied texts that no new line
        ' claimed are still listed here.
        For Each ConLineOBJ As ObjectId In oNewSymbolsAttrConLine
            If ConLineOBJ.IsErased Then Continue For
            Dim oEntity As Entity = acTrans.GetObject(ConLineOBJ, OpenMode.ForRead)
            Dim ResOAttr As ResultBuffer = oEntity.GetXDataForApplication("HyDrawConText")
            If Not ResOAttr Is Nothing Then
                oEntity.UpgradeOpen()
                oEntity.Erase()
            End If
        Next
    End Sub

    Private Sub ConnectionSplitonMove(ByVal acTrans As Transaction, ByVal blkRef As BlockReference)
        ' A temporary clone of the moved symbol is put back at its pre-move position; for example,
        ' a move from (0,0) to (10,0) gives the vector (-10,0). Port connections are checked on
        ' the clone, connections near the moved symbol are updated from the result, and the clone
        ' is then erased.
        Dim oVector As Vector3d = blkRef.Position.GetVectorTo(PreviousBlkRefPosition)
        Dim oMatrix As Matrix3d = Matrix3d.Displacement(oVector)
        Dim oblkReflist As New ObjectIdCollection()
        oblkReflist.Add(blkRef.ObjectId)
        Dim objIdMap As New IdMapping
        oDocument.Database.DeepCloneObjects(oblkReflist, oDocument.Database.CurrentSpaceId, objIdMap, False)
        Dim BlkRefnew As BlockReference = acTrans.GetObject(objIdMap(blkRef.ObjectId).Value, OpenMode.ForRead)
        BlkRefnew.UpgradeOpen()
        BlkRefnew.TransformBy(oMatrix)
        BlkRefnew.DowngradeOpen()
        HyDrawCAD_CommonFunction.CCommand.IsSymbolPortConnected(BlkRefnew.ObjectId, ConnectionLines, FreeCollinearPorts)
        If FreeCollinearPorts.Count > 0 Then
            HyDrawCAD_CommonFunction.CCommand.UpdateConnectionNearSymbol(oDocument, blkRef.ObjectId, ConnectionLines, FreeCollinearPorts)
        End If
        FreeCollinearPorts = New ObjectIdCollection()
        BlkRefnew.UpgradeOpen()
        BlkRefnew.Erase()
    End Sub

    Public Function UpdateCopiedPortData(ByRef Portref As BlockReference, ByVal oDocument As Document, ByVal acTrans As Transaction)
        ' Every HyDraw envelope is tested edge by edge, with the last vertex closing back to the
        ' first; four vertices give edges 0-1, 1-2, 2-3 and 3-0. The first edge the port touches
        ' writes EnvelopeData on the port (envelope handle, port position and a flag) and ends the
        ' search.
        Dim selEnvObjIds() As ObjectId = HyDrawCAD_CommonFunction.CCommand.SelectAllHyDrawEnvelope(oDocument)
        Dim oPoly As New Polyline
        Dim tmpLine As Line
        Dim varPntvalue As IntPtr = 0
        Dim varGsmtValue As IntPtr = 0
        Dim varPnt3d As New Point3dCollection
        Dim lPortOnEnv As Boolean = False
        For Each acObjId As ObjectId In selEnvObjIds
            If lPortOnEnv = False Then
                oPoly = acTrans.GetObject(acObjId, OpenMode.ForRead)
                For i As Integer = 0 To oPoly.NumberOfVertices - 1
                    If (oPoly.NumberOfVertices > i + 1) Then
                        tmpLine = New Line(oPoly.GetPoint3dAt(i), oPoly.GetPoint3dAt(i + 1))
                    Else
                        tmpLine = New Line(oPoly.GetPoint3dAt(i), oPoly.GetPoint3dAt(0))
                    End If
                    Portref.IntersectWith(tmpLine, Intersect.OnBothOperands, varPnt3d, varPntvalue, varGsmtValue)
                    If varPnt3d.Count > 0 Then
                        Dim PortPosOnEnv As Integer = HyDrawCAD_CommonFunction.CCommand.PortPositionOnEnvelope(acObjId, Portref)
                        Portref.UpgradeOpen()
                        Dim envData As ResultBuffer = New ResultBuffer()
                        envData.Add(New TypedValue(1001, "EnvelopeData"))
                        envData.Add(New TypedValue(1000, acObjId.Handle.Value.ToString()))
                        envData.Add(New TypedValue(1040, PortPosOnEnv))
                        envData.Add(New TypedValue(1041, True))
                        Portref.XData = envData
                        lPortOnEnv = True
                        Exit For
                    End If
                Next
            End If
        Next
    End Function

    Private Sub NewSymbolEnvelopeHandle(ByVal acTrans As Transaction, ByVal oEntity As Polyline)
        Dim oItemID As String = ""
        Dim ptItemidText As New Point3d()
        Dim strDBTextHandle As String
        Dim oBrsOA As DBText
        Dim oDrgSettings As Settings
        Dim MyBalloons As HyDrawSystem.Accessories

        ' Texts copied with the envelope are handled first. Item-id and accessory-id texts are
        ' erased once their text and position have been kept; other texts are bound to the new
        ' envelope by internal name. The texts copied with this envelope name the envelope that
        ' its own display texts belong to, and each internal name is taken once, so each of
        ' several copies made in one command takes its own texts.
        Dim SourceEnvHandle As String = ""
        For Each TextHandle As String In symbProp.GetEnvDisplayTextHandles(oEntity)
            Dim TextObjId As ObjectId = GetObjectIDFromHandle(TextHandle)
            If TextObjId.IsNull Then Continue For
            Dim SourceText As DBText = TryCast(acTrans.GetObject(TextObjId, OpenMode.ForRead, True), DBText)
            If Not SourceText Is Nothing Then SourceEnvHandle = symbProp.GetEnvHandleOfDisplayText(SourceText)
        Next
        Dim TakenNames As New List(Of String)
        If Not oNewSymbolsAttr Is Nothing Then
            If oNewSymbolsAttr.Count > 0 Then
                For i As Integer = 0 To oNewSymbolsAttr.Count - 1
                    oBrsOA = CType(acTrans.GetObject(oNewSymbolsAttr(i), OpenMode.ForWrite, True), DBText)
                    If oBrsOA.IsErased Then Continue For
                    Dim PropName As String = symbProp.GetInternalNameofDBText(oBrsOA)
                    If (SourceEnvHandle <> "" And symbProp.GetEnvHandleOfDisplayText(oBrsOA) <> SourceEnvHandle) Or TakenNames.Contains(PropName) Then Continue For
                    TakenNames.Add(PropName)
                    If PropName.ToUpperInvariant() = "ITEMID" Or PropName.ToUpperInvariant.StartsWith("ACCESSORYID") Then
                        oItemID = oBrsOA.TextString
                        ptItemidText = oBrsOA.Position
                        oBrsOA.Erase()
                    Else
                        'If a new item Id text is moved to the itemid text of an envelope then balloon and text display needs to be updated
                        symbProp.AddEnvXdataToDisplayText(oDocument, acTrans, oBrsOA, oEntity.ObjectId.Handle.Value.ToString, PropName)
                        symbProp.UpdateEnvelopeDisplayTextHandleByInternalName(oEntity, PropName, oBrsOA.ObjectId.Handle.Value.ToString())
                    End If
                Next
            End If
        End If
        oDrgSettings = CUtility.ReadData(oDocument)
        Dim appname As String = oDrgSettings.Application
        Dim txtHeight As Double = oDrgSettings.ItemIDTextSize

        ' Envelopes in the parts list get a new item id, except inside the block editor, where the
        ' copied value is kept. The text is placed at the copied text's position, or at the origin
        ' if none was found, and the id is saved as the last one used.
        If symbProp.IsIncludedinPartList(oEntity) Then
            Dim StrItemID As HyDrawSystem.PropertySpec = New HyDrawSystem.PropertySpec("ItemID", "Item ID")

            If (Autodesk.AutoCAD.Internal.AcAeUtilities.IsInBlockEditor()) Then
                StrItemID.Value = oItemID
            Else
                StrItemID.Value = CUtility.GetNewItemID(oDocument)
            End If

            StrItemID.Visible = True
            strDBTextHandle = symbProp.AddEnvelopeOtherDisplayText(acTrans, oEntity, StrItemID, txtHeight)
            Dim Objid As ObjectId = GetObjectIDFromHandle(strDBTextHandle)
            Dim odbt As DBText = CType(acTrans.GetObject(Objid, OpenMode.ForWrite), DBText)
            odbt.Position = ptItemidText
            odbt.DowngradeOpen()
            symbProp.AddEnvelopeDisplayTextHandle(oEntity, StrItemID.InternalName, strDBTextHandle)
            symbProp.DrawEnvelopeBalloon(acTrans, oEntity, oDrgSettings.BalloonType)
            CUtility.SaveLastItemIDUsed(StrItemID.Value, oDocument)
        End If
        'Copied Accessory Item balloon And Text update On  new Envelope
        MyBalloons = symbProp.ReadAccessory(oEntity)
        ' Each accessory's balloon is deleted, and its item-id text and balloon are recreated for
        ' the new envelope.
        For accIndex As Integer = 0 To MyBalloons.Count - 1
            Dim loopAcc As HyDrawSystem.Accessory = MyBalloons(accIndex)
            symbProp.DeleteAccssryBalloon(oEntity.ObjectId, loopAcc.NameID)
            strDBTextHandle = symbProp.AddEnvelopeAccessoryItemIDText(acTrans, oEntity, accIndex, loopAcc.ItemID.Value, txtHeight, True)
            symbProp.AddEnvelopeDisplayTextHandle(oEntity, loopAcc.NameID, strDBTextHandle)
            symbProp.DrawEnvelopeAccssryBalloon(acTrans, oEntity, loopAcc.NameID, oDrgSettings.AccessoryBalloonType)
        Next
        'Copied Design Note Data On  new Envelope
        Dim oDesignNoteData2 As String = symbProp.ReadDesignNote(oEntity)
        If Not oDesignNoteData2 = "" Then
            symbProp.SaveDesignNote(oEntity.ObjectId, oDesignNoteData2)
        End If
    End Sub

    Private Sub GetBalloonTextCollectionInsideSubSystem(acTrans As Transaction, _
                                                BalloonEnumerator As BlockTableRecordEnumerator, _
                                                ByRef DbTextColl As Microsoft.VisualBasic.Collection, _
                                                ByRef BalloonColl As Microsoft.VisualBasic.Collection, _
                                                ByRef EnvPortColl As Microsoft.VisualBasic.Collection)

        ' Loops thourg entity
        While BalloonEnumerator.MoveNext()
            ' Opens object id for read
            Dim oblockEntity As Entity = acTrans.GetObject(BalloonEnumerator.Current, OpenMode.ForRead)
            ' If sub object is DBText then update its tag and prompt.
            If TypeOf oblockEntity Is DBText Then
                ' Items are keyed by decimal handle text, so each handle appears only once per
                ' collection. Texts, ports and balloons are sorted into separate collections for
                ' UpdateXdataforEachChildEntity.
                DbTextColl.Add(oblockEntity.Handle.Value, CStr(oblockEntity.Handle.Value))
            ElseIf symbProp.IsPortSymbol(oblockEntity) = True Then
                EnvPortColl.Add(oblockEntity.Handle.Value, CStr(oblockEntity.Handle.Value))
                ' If sub object is Accessory Balloon Then
            Else
                Dim oReBufxBALLOON As ResultBuffer = oblockEntity.GetXDataForApplication("HyDrawBalloon")
                If Not oReBufxBALLOON Is Nothing Then
                    BalloonColl.Add(oblockEntity.Handle.Value, CStr(oblockEntity.Handle.Value))
                End If
            End If
        End While
    End Sub

    Public Sub AddXDataToChildComponent(oEnt As Entity)
        'sets new XDATA for copied symbol in order to set relationship between 
        'copied Symbol And parent Symbol In terms of component  And subsystem.
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
            Dim oRegTable As RegAppTable
            Try
                ' The application name must be registered before xdata can use it.
                oRegTable = acTrans.GetObject(oDocument.Database.RegAppTableId, OpenMode.ForWrite)
                If oRegTable.Has("ComponentHandleStr") = False Then
                    Dim oRegTableRecord As RegAppTableRecord = New RegAppTableRecord()
                    oRegTableRecord.Name = "ComponentHandleStr"
                    oRegTable.Add(oRegTableRecord)
                    acTrans.AddNewlyCreatedDBObject(oRegTableRecord, True)
                End If
                ' The XML has the form <CompHandle>ITEM#<SymbolID>handle</SymbolID></CompHandle>
                ' and is stored as UTF-8 bytes in a 1004 binary group, from which
                ' UpdateOriginalHandleofEachChild reads SymbolID back. This transaction is nested
                ' in the caller's, so it becomes final only when the outer transactions commit.
                Dim oCompHdlDoc As XDocument = New XDocument()
                Dim oCompElement As XElement = New XElement("CompHandle", "ITEM#")
                Dim oElement As XElement = New XElement("SymbolID", oEnt.Handle.Value)
                oCompElement.Add(oElement)
                oCompHdlDoc.Add(oCompElement)
                Dim xmlString As String = oCompHdlDoc.ToString()
                Dim objResBuff As New ResultBuffer
                objResBuff.Add(New TypedValue(1001, "ComponentHandleStr"))
                Dim byteEncode As New System.Text.UTF8Encoding()
                objResBuff.Add(New TypedValue(1004, byteEncode.GetBytes(xmlString)))
                oEnt.XData = objResBuff
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    Private Sub UpdateOriginalHandleofEachChild(ByVal oParent As BlockReference)
        ' Locks the document and starts a transaction nested inside the one held by
        ' OnCommandEndedExtended. Its commit takes effect only when that outer transaction
        ' commits.
        Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
                Try
                    ' Opens the block table record For read
                    Dim blobkRef As BlockReference = oParent
                    Dim btr As BlockTableRecord = acTrans.GetObject(blobkRef.BlockTableRecord, _
                                                        OpenMode.ForRead)
                    ' Two enumerators are needed because the first pass consumes one: enumerator2
                    ' collects texts, ports and balloons, and enumerator then walks the children.
                    Dim enumerator As BlockTableRecordEnumerator = btr.GetEnumerator()
                    Dim enumerator2 As BlockTableRecordEnumerator = btr.GetEnumerator()
                    Dim oDbTextColl As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection()
                    Dim oBalloonColl As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection()
                    Dim EnvPortColl As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection()
                    Dim ObjComp As Entity
                    ' first collect all ballons and other item id symbols
                    GetBalloonTextCollectionInsideSubSystem(acTrans, enumerator2, oDbTextColl, oBalloonColl, EnvPortColl)
                    Dim SymbID As String
                    ' Loops thourg entity
                    While enumerator.MoveNext()
                        ObjComp = acTrans.GetObject(enumerator.Current, OpenMode.ForRead)
                        If symbProp.IsValidSymbol(ObjComp) Or symbProp.IsHyDrawConnector(ObjComp) Then
                            ' The SymbolID read here was written by an earlier
                            ' AddXDataToChildComponent call. After UpdateXdataforEachChildEntity
                            ' has used it, the xdata is rewritten with the child's current handle.
                            ' A child without it has none.
                            SymbID = Nothing
                            Dim reBuf As ResultBuffer = ObjComp.GetXDataForApplication("ComponentHandleStr")
                            ' Begin
                            If Not reBuf Is Nothing Then
                                For Each typeValue As TypedValue In reBuf
                                    Try
                                        If typeValue.TypeCode = 1004 Then
                                            Dim encodeStr As String = ByteArrayToStr(CType(CObj(typeValue.Value), Byte()))
                                            Dim xmldoc As XDocument = XDocument.Parse(encodeStr)

                                            SymbID = xmldoc.Descendants("SymbolID")(0).Value
                                            Exit For
                                        End If
                                    Catch
                                    End Try
                                Next
                            End If
                            ' END
                            symbProp.UpdateXdataforEachChildEntity(acTrans, ObjComp, SymbID, oDbTextColl, oBalloonColl, EnvPortColl)
                            ObjComp.UpgradeOpen()
                            AddXDataToChildComponent(ObjComp)
                            ObjComp.DowngradeOpen()
                        End If
                    End While
                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
    End Sub

    Private Sub OnObjectModified(sender As Object, e As ObjectEventArgs)
        ' Only records ids; all geometry work waits until the command ends. Nothing is recorded
        ' when no command is active, when the document is inactive, or for commands outside the
        ' three handled lists.
        If VariablesNFunctions.IsCommandActive = False Then Exit Sub
        If oDocument Is Nothing Then Exit Sub
        If oDocument.IsActive = False Then Exit Sub
        Try
            If oDocument.CommandInProgress.ToUpperInvariant = String.Empty Then
            ElseIf CommandstoHandle.Contains(oDocument.CommandInProgress.ToUpperInvariant) Or AlignCommandstoHandle.Contains(oDocument.CommandInProgress.ToUpperInvariant) Or ConnectionCommands.Contains(oDocument.CommandInProgress.ToUpperInvariant) Then
                If TypeOf (e.DBObject) Is BlockReference Then
                    ' Copies already in NewSymbols are not also recorded as modified.
                    If Not e.DBObject.IsErased And Not ModifiedSymbols.Contains(e.DBObject.ObjectId) And _
                        Not NewSymbols.Contains(e.DBObject.ObjectId) Then ' resolving 855
                        ModifiedSymbols.Add(e.DBObject.ObjectId)
                    End If
                ElseIf TypeOf (e.DBObject) Is Polyline Then
                    If Not e.DBObject.IsErased And Not ModifiedConnection.Contains(e.DBObject.ObjectId) And _
                        Not NewSymbols.Contains(e.DBObject.ObjectId) Then
                        ModifiedConnection.Add(e.DBObject.ObjectId)
                    End If
                ElseIf TypeOf (e.DBObject) Is AttributeReference Then
                    If Not e.DBObject.IsErased And Not ModifiedSymbols.Contains(e.DBObject.OwnerId) Then ' resolving 855
                        ' During GRIP_STRETCH, moving an attribute tagged ITEM# does not mark its
                        ' symbol as modified. Any other attribute change marks the owning symbol.
                        If oDocument.CommandInProgress.ToUpperInvariant.Equals("GRIP_STRETCH") Then
                            Dim itemIDAttrRef As AttributeReference = CType(e.DBObject, AttributeReference)
                            If Not itemIDAttrRef.Tag.Equals("ITEM#") Then
                                If Not ModifiedSymbols.Contains(e.DBObject.OwnerId) Then ' resolving 855
                                    ModifiedSymbols.Add(e.DBObject.OwnerId)
                                End If
                            End If
                        Else
                            If Not ModifiedSymbols.Contains(e.DBObject.OwnerId) Then ' resolving 855
                                ModifiedSymbols.Add(e.DBObject.OwnerId)
                            End If
                        End If
                    End If
                ElseIf TypeOf (e.DBObject) Is DBText Then
                    If Not e.DBObject.IsErased And Not ModifiedSymbols.Contains(e.DBObject.OwnerId) Then ' resolving 855
                        ' A modified DBText marks the envelope whose handle is stored in the
                        ' text's xdata.
                        Dim hand As String = symbProp.GetEnvHandleOfDisplayText(DirectCast(e.DBObject, DBText))
                        Dim blkid As ObjectId = GetObjectIDFromHandle(hand)
                        If Not ModifiedSymbols.Contains(blkid) Then
                            ModifiedSymbols.Add(blkid)
                        End If
                    End If
                ElseIf TypeOf (e.DBObject) Is MText Then
                    If Not e.DBObject.IsErased Then ' resolving 855
                        If Not ModifiedConText.Contains(e.DBObject.ObjectId) Then
                            ModifiedConText.Add(e.DBObject.ObjectId)
                        End If
                    End If
                Else
                    ' Other entity types are examined only under entity-creation commands, and
                    ' only lines, arcs and polylines among them. An envelope adds its own id to
                    ' ModifiedSymbols.
                    If EntityCreationCommands.Contains(oDocument.CommandInProgress.ToUpperInvariant) Then
                        If TypeOf (e.DBObject) Is Line Or TypeOf (e.DBObject) Is Arc Or TypeOf (e.DBObject) Is Polyline Then
                            If symbProp.IsEnvelope(e.DBObject) Then
                                If Not e.DBObject.IsErased And Not ModifiedSymbols.Contains(e.DBObject.OwnerId) Then
                                    ModifiedSymbols.Add(e.DBObject.ObjectId)
                                End If
                            End If
                            Dim ConnectionID As String = Nothing
                            ConnectionID = GetConnectionID(e.DBObject)
                            If Not ConnectionID.Trim() = String.Empty Then
                                If TypeOf (e.DBObject) Is Polyline Then
                                    If Not ConnectionDotsAdded.Contains(e.DBObject.ObjectId) Then
                                        ConnectionDotsAdded.Add(e.DBObject.ObjectId)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            log("OnObjectModified finished")
        Catch ex As Exception
            log("OnObjectModified exception")
        End Try
    End Sub

    Private Sub OnObjectErased(sender As Object, e As ObjectErasedEventArgs)
        Try
            If VariablesNFunctions.IsCommandActive = False Then Exit Sub
            If oDocument Is Nothing Then Exit Sub
            If oDocument.IsActive = False Then Exit Sub
            ' e.Erased is False when an erase is undone, and a valid symbol restored that way is
            ' queued as modified. Erased valid symbols are recorded for cleanup and restacking.
            ' Erasing a port outside EXPLODE also queues its envelope for regeneration.
            If oDocument.CommandInProgress.ToUpperInvariant = String.Empty Then
            ElseIf CommandstoHandle.Contains(oDocument.CommandInProgress.ToUpperInvariant) Then
                Try
                    If (TypeOf (e.DBObject) Is BlockReference) Then
                        If e.Erased Then
                            If symbProp.IsValidSymbol(e.DBObject) Then
                                ErasedSymbols.Add(e.DBObject.Handle.Value)
                                ErasedSymbolsCollection.Add(e.DBObject.ObjectId)
                                If symbProp.IsPortSymbol(e.DBObject) Then
                                    If oDocument.CommandInProgress.ToUpperInvariant <> "EXPLODE" Then
                                        Dim EnvID As ObjectId = symbProp.GetEnvelopeFromPort(e.DBObject)
                                        If Not RegenEnvelope.ContainsKey(EnvID.Handle) Then RegenEnvelope.Add(EnvID.Handle, EnvID)
                                    End If
                                End If
                            End If
                        Else
                            If Not ModifiedSymbols.Contains(e.DBObject.ObjectId) Then
                                If symbProp.IsValidSymbol(e.DBObject) Then
                                    ModifiedSymbols.Add(e.DBObject.ObjectId)
                                End If
                            End If
                        End If
                    Else
                        If symbProp.IsEnvelope(e.DBObject) Then
                            If e.Erased Then
                                'when envelope is erased the then PropertyManager's subsystem tab will not automatically refresh 
                                'so update the subsystem tab of prop manager
                                HyDrawCAD_PropertyManager.HyDrawPropertyManager.DeleteFromHyDrawSystemTab("Envelope", e.DBObject.Handle.Value)
                            End If
                        End If
                    End If
                    log("OnObjectErased finished")
                Catch ex As Exception
                    log("OnObjectErased exception")
                End Try
            End If
        Catch ex As Exception
            log("OnObjectErased exception")
        End Try
    End Sub

    Private Sub OnObjectAppended(sender As Object, e As ObjectEventArgs)
        Try
            If VariablesNFunctions.IsCommandActive = False Then Exit Sub
            If oDocument Is Nothing Then Exit Sub
            If oDocument.IsActive = False Then Exit Sub
            Dim oPropText As String = String.Empty
            ' Records copies made by entity-creation commands, and the order of the tests matters.
            ' Block references and polylines go to NewSymbols first, then any other object with
            ' balloon xdata. A DBText goes to the envelope-text list when it names an envelope,
            ' and always to the connection-text candidates. An MText goes only to the candidates.
            If oDocument.CommandInProgress.ToUpperInvariant = String.Empty Then
            ElseIf EntityCreationCommands.Contains(oDocument.CommandInProgress.ToUpperInvariant) Then
                Dim ocontype As ResultBuffer = e.DBObject.GetXDataForApplication("HyDrawBalloon")
                If TypeOf (e.DBObject) Is BlockReference Then
                    If Not e.DBObject.IsErased Then
                        If Not NewSymbols.Contains(e.DBObject.ObjectId) Then
                            NewSymbols.Add(e.DBObject.ObjectId)
                        End If
                    End If
                ElseIf TypeOf (e.DBObject) Is Polyline Then
                    If Not e.DBObject.IsErased Then
                        If Not NewSymbols.Contains(e.DBObject.ObjectId) Then
                            NewSymbols.Add(e.DBObject.ObjectId)
                        End If
                    End If
                ElseIf Not ocontype Is Nothing Then
                    If Not e.DBObject.IsErased Then
                        If Not NewSymbols.Contains(e.DBObject.ObjectId) Then
                            NewSymbols.Add(e.DBObject.ObjectId)
                        End If
                    End If
                ElseIf TypeOf (e.DBObject) Is DBText Then
                    If Not e.DBObject.IsErased Then
                        If Not oNewSymbolsAttr.Contains(e.DBObject.ObjectId) Then
                            oPropText = symbProp.GetEnvHandleOfDisplayText(DirectCast(e.DBObject, DBText))
                            If Not oPropText = String.Empty Then
                                oNewSymbolsAttr.Add(e.DBObject.ObjectId)
                            End If
                        End If
                    End If
                    If Not e.DBObject.IsErased Then
                        If Not oNewSymbolsAttrConLine.Contains(e.DBObject.ObjectId) Then
                            oNewSymbolsAttrConLine.Add(e.DBObject.ObjectId)
                        End If
                    End If
                    'End Value enhancement changes.
                ElseIf TypeOf (e.DBObject) Is MText Then
                    If Not e.DBObject.IsErased Then
                        If Not oNewSymbolsAttrConLine.Contains(e.DBObject.ObjectId) Then
                            oNewSymbolsAttrConLine.Add(e.DBObject.ObjectId)
                        End If
                    End If
                    'End Value enhancement changes.
                End If
            End If
            log("OnObjectAppended finished")
        Catch ex As Exception
            log("OnObjectAppended exception")
        Finally
        End Try
    End Sub

    Private Sub OnDocumentBecameCurrent(sender As Object, e As DocumentCollectionEventArgs)
        Try
            log("OnDocumentBecameCurrent")
            If e.Document IsNot Nothing Then
                ' Switching documents rebinds oDocument, which also moves the WithEvents selection
                ' handler; the database handlers stay attached per document from creation. The
                ' helpers are rebuilt for the new document.
                oDocument = e.Document
                HyDrawCAD_LibraryExplorer.VESTCommands.UpdateButtonState()
                ShowHidePropManagerAndIsoAfterEdit(oDocument, False)
                Dim oRibbonMenu As clsRibbonMenu = New clsRibbonMenu
                symbProp = New HyDrawCAD_InsertSymbol.SymbolProperty(oDocument)
                HyDrawCoFunction = New HyDrawCAD_CommonFunction.CCommand(oDocument)
                Dim checkBedit As Int32 = Application.GetSystemVariable("BLOCKEDITOR") 'This method call reports the value of the named system variable.
                ' Nothing more is done while the block editor is open.
                If checkBedit = "1" Then ' It means bedit is open so don't perform any action
                    Exit Sub
                End If
                ' PushDbmod and PopDbmod bracket the layer creation so that it does not mark the
                ' drawing as modified.
                oDocument.PushDbmod()
                LoadISOLayers()
                log("OnDocumentBecameCurrent after LoadISOLayers")
                Dim result As String = ""
                ' The ribbon is refreshed only when IsOpenForEditing returns False.
                If Not IsOpenForEditing(result) Then
                    oRibbonMenu.RefreshRibbonMenu()

                End If
                oDocument.PopDbmod()
                oRibbonMenu = Nothing
            End If
            log("OnDocumentBecameCurrent ended")
        Catch ex As Exception
            log("OnDocumentBecameCurrent exception")
        End Try
    End Sub

    Private Sub OnDocumentToBeDeactivated(sender As Object, e As DocumentCollectionEventArgs)
        Try
            log("OnDocumentToBeDeactivated")
            If e.Document IsNot Nothing Then
                If oDocument Is Nothing Then Exit Sub
                If oDocument.Database Is Nothing Then Exit Sub
                ' Acts only for the tracked document, whose pickfirst selection is cleared as it
                ' loses focus.
                If Not (e.Document Is oDocument) Then Exit Sub
                Dim oSelectionSet1 As SelectionSet = Nothing
                oDocument.Editor.SetImpliedSelection(oSelectionSet1)
            End If
            log("OnDocumentToBeDeactivated ended")
        Catch ex As Exception
            log("OnDocumentToBeDeactivated exception")
        End Try
    End Sub

    Private Sub UpdateLibraryExplorer()

        ' Does nothing until the Library Explorer palette set exists.
        If Not HyDrawCAD_LibraryExplorer.VESTCommands.LibraryExplorerPaletteSet Is Nothing Then
            HyDrawCAD_LibraryExplorer.VESTCommands.UpdateLibraryExplorer(False)
        End If
    End Sub

    Private Sub OnDocumentToBeDestroyed(sender As Object, e As DocumentCollectionEventArgs)
        Try
            log("OnDocumentToBeDestroyed")
            If e.Document Is Nothing Then Exit Sub
            ' Detaches the per-document handlers of the closing document. symbProp is dropped, so
            ' code that runs before another document becomes current recreates it wherever it
            ' checks for Nothing.
            RemoveHandler e.Document.CommandEnded, AddressOf OnCommandEnded
            RemoveHandler e.Document.Database.ObjectModified, AddressOf OnObjectModified
            RemoveHandler e.Document.Database.ObjectAppended, AddressOf OnObjectAppended
            RemoveHandler e.Document.Database.ObjectReappended, AddressOf OnObjectAppended
            RemoveHandler e.Document.Database.ObjectErased, AddressOf OnObjectErased
            RemoveHandler e.Document.CommandWillStart, AddressOf OnCommandWillStart
            RemoveHandler e.Document.CommandCancelled, AddressOf CommandFailedOrCanceledHandler
            symbProp = Nothing
            log("OnDocumentToBeDestroyed ended")
        Catch ex As Exception
            log("OnDocumentToBeDestroyed exception")
        End Try
    End Sub

    Private Sub DeleteExtensionData(ByVal oActiveDocument As Document)
        ' Removes the AddEditType xrecord from the extension dictionary of the named objects
        ' dictionary. A missing entry is ignored by the inner Catch, and the transaction still
        ' commits.
        Dim xrecName As String = "AddEditType"
        Dim rb As ResultBuffer = Nothing
        Dim openCloseTrans As OpenCloseTransaction = oActiveDocument.TransactionManager.StartOpenCloseTransaction()
        Dim oDocumentLock As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim nodb As DBObject = openCloseTrans.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            Dim nod As DBDictionary = CType(openCloseTrans.GetObject(nodb.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
            Dim idtypeofxname As New ObjectId()
            Dim typeofxname As Xrecord
            Dim resbufortyepe As New ResultBuffer()
            Try
                idtypeofxname = nod.GetAt(xrecName)
                typeofxname = CType(openCloseTrans.GetObject(idtypeofxname, OpenMode.ForRead), Xrecord)
                typeofxname.UpgradeOpen()
                typeofxname.Erase()
                typeofxname.Dispose()
                nod.UpgradeOpen()
                nod.Remove(idtypeofxname)
                nod.DowngradeOpen()
            Catch
            End Try
            openCloseTrans.Commit()
        Catch ex As Exception
            openCloseTrans.Abort()
        Finally
            openCloseTrans.Dispose()
            oDocumentLock.Dispose()
        End Try
    End Sub

    Private Sub CheckIfDrawingIsOldOrNew(ByVal oDoc As Document)
        If oDoc Is Nothing Then Exit Sub
        If oDocument.IsActive = False Then Exit Sub
        ' Only the first model-space polyline carrying a VESTHyDraw xrecord is inspected. An empty
        ' Version property there shows the update dialog once, and the scan stops either way.
        Dim oCloseTransaction1 As OpenCloseTransaction = oDoc.Database.TransactionManager.StartOpenCloseTransaction()
        Try

            Dim blkableRecord As BlockTable = CType(oCloseTransaction1.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim bTableRecord As BlockTableRecord = CType(oCloseTransaction1.GetObject(blkableRecord(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
            Dim myEnum As BlockTableRecordEnumerator = bTableRecord.GetEnumerator()
            While myEnum.MoveNext()
                Dim oEntity As Entity = CType(oCloseTransaction1.GetObject(myEnum.Current, OpenMode.ForRead), Entity)
                If TypeOf oEntity Is Polyline Then
                    Dim lnRBffr As ResultBuffer = GetXRecordData(oCloseTransaction1, oEntity)
                    If Not lnRBffr Is Nothing Then
                        Dim version As String = GetPropValueWithBuffer(oCloseTransaction1, CType(oEntity, Polyline), "Version", "InternalProperties", lnRBffr)
                        If version.Trim() = String.Empty Then
                            Dim oMessage As FUpdateMessage = New FUpdateMessage()
                            oMessage.ShowDialog()
                            oMessage = Nothing
                        End If
                        Exit While
                    End If
                End If
            End While
            oCloseTransaction1.Commit()
        Catch ex As Exception
            oCloseTransaction1.Abort()
        Finally
            oCloseTransaction1.Dispose()
        End Try

    End Sub

    Friend Function GetXRecordData(ByVal Trans As Transaction, ByVal oEntity As Autodesk.AutoCAD.DatabaseServices.Entity) As ResultBuffer
        Try
            ' Returns the data of the VESTHyDraw xrecord in the entity's extension dictionary. It
            ' returns Nothing when there is no dictionary, no such entry, or any failure.
            If oEntity.ExtensionDictionary.IsNull Then Return Nothing
            Dim nod As DBDictionary = CType(Trans.GetObject(oEntity.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
            Dim idCustInfoDict As New ObjectId()
            Dim hxrec As Xrecord
            Dim rb As ResultBuffer
            Try
                idCustInfoDict = nod.GetAt("VESTHyDraw")
                hxrec = CType(Trans.GetObject(idCustInfoDict, OpenMode.ForRead), Xrecord)
                rb = hxrec.Data
                Return rb
            Catch
                Return Nothing
            End Try
        Catch
            Return Nothing
        End Try
    End Function

    Public Function GetPropValueWithBuffer(ByVal actrans As Transaction, ByVal oConnection As Polyline, ByVal InternalName As String, ByVal SectionName As String, ByVal myResBuffer As ResultBuffer) As String
        Try
            ' The XML root's children are sections. Inside the section named SectionName, each
            ' node carries InternalName and Value attributes, and the Value of the first node
            ' whose InternalName matches is returned; for example, <InternalProperties><P
            ' InternalName="Version" Value="x"/></InternalProperties> gives "x" for Version. Parse
            ' failures, missing attributes and no match all give an empty string.
            Dim xmlStr As String = GetStrFromBuffer(myResBuffer)
            Dim xmlDoc As XmlDocument = New XmlDocument()
            Try
                xmlDoc.LoadXml(xmlStr)
            Catch ex As Exception
                Return String.Empty
            End Try
            If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For nodeIndex As Integer = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    'Compare Section Name
                    If xmlDoc.ChildNodes.Item(0).ChildNodes(nodeIndex).Name = SectionName Then
                        Dim xmlNodeObj As XmlNode
                        For Each xmlNodeObj In xmlDoc.ChildNodes.Item(0).ChildNodes(nodeIndex).ChildNodes
                            If xmlNodeObj.Attributes.GetNamedItem("InternalName").InnerText = InternalName Then
                                Return xmlNodeObj.Attributes.GetNamedItem("Value").InnerText
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    Private Sub OnDocumentCreated(sender As Object, e As DocumentCollectionEventArgs)
        Try
            log("OnDocumentCreated")
            If e.Document Is Nothing Then Exit Sub
            ' Attaches the per-document handlers to each new or opened document, then prepares it.
            ' The preparation covers ISO layers, layer xdata, an old-drawing check, palettes per
            ' the settings, a registered application, table-style text styles and a drawing
            ' update, all bracketed by PushDbmod and PopDbmod.
            oDocument = e.Document
            oDocument.PushDbmod()
            AddHandler oDocument.Database.ObjectModified, AddressOf OnObjectModified
            AddHandler oDocument.Database.ObjectAppended, AddressOf OnObjectAppended
            AddHandler oDocument.Database.ObjectReappended, AddressOf OnObjectAppended
            AddHandler oDocument.Database.ObjectErased, AddressOf OnObjectErased
            AddHandler oDocument.CommandEnded, AddressOf OnCommandEnded
            AddHandler oDocument.CommandWillStart, AddressOf OnCommandWillStart
            AddHandler oDocument.CommandCancelled, AddressOf CommandFailedOrCanceledHandler
            Try
                Application.SetSystemVariable("NAVVCUBEDISPLAY", 1)
            Catch
            End Try
            symbProp = New HyDrawCAD_InsertSymbol.SymbolProperty(oDocument)
            Dim oRibbonMenu As clsRibbonMenu = New clsRibbonMenu()
            log("ObjRibbon object created")
            HyDrawCoFunction = New HyDrawCAD_CommonFunction.CCommand(oDocument)
            Dim drgSettimgs As Settings = CUtility.ReadData(oDocument)
            log("ReadData done")
            LoadISOLayers()
            log("LoadISOLayers done")
            Dim oLayerSettings As LayerSettings = New LayerSettings()
            oLayerSettings.GenerateLayerXData(oDocument)
            oLayerSettings = Nothing
            CheckIfDrawingIsOldOrNew(oDocument)
            Dim result As String = ""
            ' Palettes and the ribbon are set up only when IsOpenForEditing returns False.
            If Not IsOpenForEditing(result) Then
                oRibbonMenu.RefreshRibbonMenu()
                If drgSettimgs.PropertyManagerLoadAtStartup Then
                    HyDrawCAD_PropertyManager.HyDrawPropertyManager.LoadPropertyManager()
                End If
                If drgSettimgs.ExplorerLoadAtStartup = True Then
                    HyDrawCAD_LibraryExplorer.VESTCommands.LoadLibraryExplorer()
                End If
                drgSettimgs = Nothing
            End If
            oRibbonMenu = Nothing
            RegisterQMXDataApp()
            SetTextStyleForTableStyle()
            symbProp.UpdateDrawing()
            oDocument.PopDbmod()
            log("OnDocumentCreated ended")
        Catch ex As Exception
            log("OnDocumentCreated exception " + ex.Message)
        End Try
    End Sub

    Private Sub RegisterQMXDataApp()
        If oDocument Is Nothing Then Exit Sub
        If oDocument.IsActive = False Then Exit Sub
        Using docLock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False), trans As OpenCloseTransaction = oDocument.Database.TransactionManager.StartOpenCloseTransaction()
            Try
                ' Registers QuickManifoldsProperties so xdata under that name can be attached; an
                ' existing registration is left alone.
                Dim rat As RegAppTable = CType(trans.GetObject(oDocument.Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)
                If Not rat.Has("QuickManifoldsProperties") Then
                    Dim QMappTblRec As RegAppTableRecord = New RegAppTableRecord()
                    QMappTblRec.Name = "QuickManifoldsProperties"
                    rat.Add(QMappTblRec)
                    trans.AddNewlyCreatedDBObject(QMappTblRec, True)
                End If
                trans.Commit()
            Catch ex As Exception
                trans.Abort()
            End Try
        End Using
    End Sub

    Private Sub SetTextStyleForTableStyle()
        If oDocument Is Nothing Then Exit Sub
        If oDocument.IsActive = False Then Exit Sub
        Using docLock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False), acTrans As OpenCloseTransaction = oDocument.Database.TransactionManager.StartOpenCloseTransaction()
            Try
                Dim TableStyleDictionary As DBDictionary = CType(acTrans.GetObject(oDocument.Database.TableStyleDictionaryId, _
                OpenMode.ForRead), DBDictionary)
                Dim oTableStyle As TableStyle
                Dim oTextStyleTable As TextStyleTable = _
                          acTrans.GetObject(oDocument.Database.TextStyleTableId, OpenMode.ForRead)
                Dim oTextStyleId As ObjectId = oTextStyleTable("Standard")
                Dim DictItem As DbDictionaryEnumerator = TableStyleDictionary.GetEnumerator()
                While DictItem.MoveNext()
                    ' Only table styles whose name contains "hydraw", in any case, are touched. An
                    ' empty text style for the data, title or header cell style is set to
                    ' Standard, and styles already set are left as they are.
                    If DictItem.Current.Key.ToLowerInvariant.Contains("hydraw") Then
                        oTableStyle = CType(acTrans.GetObject(DictItem.Current.Value, OpenMode.ForWrite), TableStyle)
                        If oTableStyle.TextStyle("_DATA").IsNull Then
                            oTableStyle.SetTextStyle(oTextStyleId, "_DATA")
                        End If
                        If oTableStyle.TextStyle("_TITLE").IsNull Then
                            oTableStyle.SetTextStyle(oTextStyleId, "_TITLE")
                        End If
                        If oTableStyle.TextStyle("_HEADER").IsNull Then
                            oTableStyle.SetTextStyle(oTextStyleId, "_HEADER")
                        End If
                        oTableStyle.DowngradeOpen()
                    End If
                End While
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    Friend Function GetObjectIDFromHandle(ByVal ObjectHandle As String) As ObjectId
        Dim addCode As Integer
        ' Handles are stored as the decimal text of Handle.Value, which CLng parses back. Blank
        ' text returns Nothing, which for the ObjectId structure equals ObjectId.Null, as does any
        ' failed lookup, so callers test IsNull. The lookup uses the active document's database,
        ' not oDocument.
        If ObjectHandle.Trim = String.Empty Then Return Nothing
        Try
            Return Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Handle(CLng(ObjectHandle)), addCode)
        Catch
            Return ObjectId.Null
        End Try
    End Function

    Private Sub LoadISOLayers()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        If doc Is Nothing Then Exit Sub
        If doc.IsActive = False Then Exit Sub
        Using docLock As DocumentLock = doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using trans As OpenCloseTransaction = doc.Database.TransactionManager.StartOpenCloseTransaction
                Try
                    Dim isAbleToRename As Boolean = False
                    Dim layerT As LayerTable = trans.GetObject(doc.Database.LayerTableId, OpenMode.ForRead)
                    ' The presence of ISO_LIN_PRE is taken to mean that all five ISO layers exist,
                    ' and nothing further is checked. Otherwise each missing layer is created with
                    ' its own color index and lineweight; ISO_LIN_CON and ISO_LIN_DRA also get the
                    ' DASHED linetype.
                    If layerT.Has("ISO_LIN_PRE") Then
                        trans.Commit()
                        Exit Sub
                    Else
                        layerT.UpgradeOpen()
                        Dim layerColor As Color = Color.FromColorIndex(ColorMethod.ByColor, 30)
                        Dim ltrec As LayerTableRecord
                        If Not layerT.Has("ISO_LIN_PRE") Then
                            ltrec = New LayerTableRecord()
                            ltrec.Name = "ISO_LIN_PRE"
                            ltrec.Color = layerColor
                            ltrec.LineWeight = LineWeight.LineWeight020
                            layerT.Add(ltrec)
                            trans.AddNewlyCreatedDBObject(ltrec, True)
                        End If

                        If Not layerT.Has("ISO_LIN_RES") Then
                            layerColor = Color.FromColorIndex(ColorMethod.ByColor, 140)
                            ltrec = New LayerTableRecord()
                            ltrec.Name = "ISO_LIN_RES"
                            ltrec.Color = layerColor
                            ltrec.LineWeight = LineWeight.LineWeight020
                            layerT.Add(ltrec)
                            trans.AddNewlyCreatedDBObject(ltrec, True)
                        End If

                        Dim LinetypeT As LinetypeTable = trans.GetObject(doc.Database.LinetypeTableId, OpenMode.ForRead)

                        If Not layerT.Has("ISO_LIN_CON") Then
                            layerColor = Color.FromColorIndex(ColorMethod.ByColor, 30)
                            ltrec = New LayerTableRecord()
                            ltrec.Name = "ISO_LIN_CON"
                            ltrec.Color = layerColor
                            ltrec.LineWeight = LineWeight.LineWeight020
                            Try
                                If LinetypeT.Has("DASHED") Then
                                    ltrec.LinetypeObjectId = LinetypeT("DASHED")
                                Else
                                    ' When DASHED is not in the table it is loaded first. If
                                    ' loading or lookup fails, the layer is still created, just
                                    ' without that linetype.
                                    LoadLineType("DASHED")
                                    ltrec.LinetypeObjectId = LinetypeT("DASHED")
                                End If
                            Catch
                            End Try
                            layerT.Add(ltrec)
                            trans.AddNewlyCreatedDBObject(ltrec, True)
                        End If

                        If Not layerT.Has("ISO_LIN_DRA") Then
                            layerColor = Color.FromColorIndex(ColorMethod.ByColor, 140)
                            ltrec = New LayerTableRecord()
                            ltrec.Name = "ISO_LIN_DRA"
                            ltrec.Color = layerColor
                            ltrec.LineWeight = LineWeight.LineWeight020
                            Try
                                If LinetypeT.Has("DASHED") Then
                                    ltrec.LinetypeObjectId = LinetypeT("DASHED")
                                Else
                                    LoadLineType("DASHED")
                                    ltrec.LinetypeObjectId = LinetypeT("DASHED")
                                End If
                            Catch
                            End Try
                            layerT.Add(ltrec)
                            trans.AddNewlyCreatedDBObject(ltrec, True)
                        End If
                        LinetypeT.Dispose()
                        If Not layerT.Has("ISO_LIN_WOR") Then
                            layerColor = Color.FromColorIndex(ColorMethod.ByColor, 70)
                            ltrec = New LayerTableRecord()
                            ltrec.Name = "ISO_LIN_WOR"
                            ltrec.Color = layerColor
                            ltrec.LineWeight = LineWeight.LineWeight020
                            layerT.Add(ltrec)
                            trans.AddNewlyCreatedDBObject(ltrec, True)
                        End If
                        trans.Commit()
                    End If
                Catch ex As Exception
                    log("Load ISO Exception " + ex.Message)
                    trans.Abort()
                End Try
            End Using
        End Using
    End Sub

    Private Sub LoadLineType(ByVal LineTypeName As String)
        If oDocument Is Nothing Then Exit Sub
        If oDocument.IsActive = False Then Exit Sub
        Using acTrans As OpenCloseTransaction = oDocument.Database.TransactionManager.StartOpenCloseTransaction()
            Try
                Dim oLineT As LinetypeTable = CType(acTrans.GetObject(oDocument.Database.LinetypeTableId, OpenMode.ForRead), LinetypeTable)
                ' A name already in the table is not reloaded. Otherwise the HyDrawiso.lin file is
                ' tried first, with HyDraw.lin as the fallback if that load throws.
                If oLineT.Has(LineTypeName.ToUpperInvariant) = False Then
                    Try
                        oDocument.Database.LoadLineTypeFile(LineTypeName.ToUpperInvariant(), "HyDrawiso.lin")
                    Catch
                        oDocument.Database.LoadLineTypeFile(LineTypeName.ToUpperInvariant(), "HyDraw.lin")
                    End Try
                End If
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    Private Function GetConnectionID(ByVal acEntity As Entity)
        Try
            Dim strConnectionID As String = String.Empty
            ' Returns the first ASCII string item (group 1000) of the ConnIdentity xdata. It
            ' returns an empty string when there is none or reading fails.
            Dim reBuf As ResultBuffer = acEntity.GetXDataForApplication(strConnIdentity)
            If Not reBuf Is Nothing Then
                Dim rbe As ResultBufferEnumerator = reBuf.GetEnumerator()
                While rbe.MoveNext()
                    Dim typeValue As TypedValue = rbe.Current
                    If (typeValue.TypeCode = CInt(DxfCode.ExtendedDataAsciiString)) Then
                        Return typeValue.Value
                    End If
                End While
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    Private Sub oDocument_ImpliedSelectionChanged(sender As Object, e As System.EventArgs) Handles oDocument.ImpliedSelectionChanged
        If oDocument Is Nothing Then Exit Sub
        If oDocument.IsActive = False Then Exit Sub
        Dim blkRef As Entity
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
            Try
                ' Runs on every pickfirst change. The selected ids are published to
                ' VariablesNFunctions.ImpliedSelectedObjIDs, which -BEDIT preparation and
                ' connection moves read later, and the type of the first selected object decides
                ' which context menu is attached. An empty selection detaches every menu and
                ' removes the highlighting.
                Dim oPromptSelectionResult As PromptSelectionResult = sender.Editor.SelectImplied()
                If (oPromptSelectionResult.Status = PromptStatus.OK) Then
                    If symbProp Is Nothing Then
                        symbProp = New HyDrawCAD_InsertSymbol.SymbolProperty(oDocument)
                    End If
                    VariablesNFunctions.ImpliedSelectedObjIDs = oPromptSelectionResult.Value.GetObjectIds()
                    For Each ImpliedSelectedObjId As ObjectId In VariablesNFunctions.ImpliedSelectedObjIDs
                        CopiedEntities.Add(ImpliedSelectedObjId)
                    Next
                    blkRef = acTrans.GetObject(oPromptSelectionResult.Value.GetObjectIds()(0), OpenMode.ForRead)
                    ' Table derives from BlockReference in the AutoCAD API, so tables reach this
                    ' branch. The table checks inside it apply when the table is neither a jumping
                    ' reference nor a valid symbol.
                    If TypeOf (blkRef) Is BlockReference Then
                        If symbProp.IsHyDrawJumpingReference(blkRef) Then
                            ' The jumping-reference menu stays attached only when a single
                            ' reference is selected.
                            If VariablesNFunctions.ImpliedSelectedObjIDs.Count = 1 Then
                                oContx.AttachJumpingReferenceContextMenu()
                            Else
                                oContx.DeAttachJumpingReferenceContextMenu()
                            End If
                        ElseIf symbProp.IsValidSymbol(blkRef.ObjectId) Then
                            oContx.AttachBlkContextMenu()
                            'Add Stack context menu to the symbol which is stacked
                            If IsStack(blkRef) Then
                                oContx.AttachStackContextMenu()
                            End If
                        ElseIf TypeOf (blkRef) Is Table Then
                            If IspartListtable(blkRef) Then
                                oContx.AttachAutoUpdatePartListContextMenu()
                            End If
                            If IsportListtable(blkRef) Then
                                oContx.AttachAutoUpdatePortListContextMenu()
                            End If
                            If IsHoseListtable(blkRef) Then
                                oContx.AttachAutoUpdateHoseListContextMenu()
                            End If
                            If IsConnectorListtable(blkRef) Then
                                oContx.AttachAutoUpdateConnectorListContextMenu()
                            End If
                        End If
                    ElseIf TypeOf (blkRef) Is Polyline Then
                        ' Selecting a connection line also highlights its display texts.
                        If symbProp.IsHyDrawConnector(blkRef) Then
                            oContx.AttachConnContextMenu()
                            HighlightLinkedConnectionAndText()
                        End If
                    ElseIf TypeOf (blkRef) Is Table Then
                        If IspartListtable(blkRef) Then
                            oContx.AttachAutoUpdatePartListContextMenu()
                        End If
                        If IsportListtable(blkRef) Then
                            oContx.AttachAutoUpdatePortListContextMenu()
                        End If
                        If IsHoseListtable(blkRef) Then
                            oContx.AttachAutoUpdateHoseListContextMenu()
                        End If
                        If IsConnectorListtable(blkRef) Then
                            oContx.AttachAutoUpdateConnectorListContextMenu()
                        End If
                    ElseIf TypeOf (blkRef) Is MText Then
                        HighlightLinkedConnectionAndText()
                    End If
                Else
                    oContx.DeAttachBlkContextMenu()
                    oContx.DeAttachConnContextMenu()
                    oContx.DeAttachJumpingReferenceContextMenu()
                    oContx.DeAttachAutoUpdatePartListContextMenu()
                    oContx.DeAttachStackContextMenu()
                    oContx.DeAttachAutoUpdatePortListContextMenu()
                    oContx.DeAttachAutoUpdateHoseListContextMenu()
                    oContx.DeAttachAutoUpdateConnectorListContextMenu()
                    UnhighlightLinkedConnectionAndText()
                End If
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    'Highlight connection and lines of jumping reference
    Private Sub HighlightLinkedConnectionAndText()
        Dim oConnectionProperties As HyDrawCAD_Connections.ConnectionProperties = New HyDrawCAD_Connections.ConnectionProperties(oDocument)
        Using actrans As Transaction = oDocument.TransactionManager.StartTransaction
            Try
                Dim displayTextHandle As String = ""
                ' For each selected display MText, the owning line and the other-side text are
                ' highlighted. For each selected connection polyline, its display text and that
                ' text's other-side text are highlighted. Every highlighted id is remembered so
                ' UnhighlightLinkedConnectionAndText can undo it, and selected ids already in that
                ' list are skipped.
                For Each id As ObjectId In VariablesNFunctions.ImpliedSelectedObjIDs
                    If Not HighlightedConnectionsAndText.Contains(id) Then
                        If id.ObjectClass.DxfName.Equals("MTEXT") Then

                            displayTextHandle = oConnectionProperties.GetLineHandleOfDispText(id, actrans)
                            Dim lineId As ObjectId = GetObjectIDFromHandle(displayTextHandle)
                            If Not lineId.IsNull Then
                                HighlightedConnectionsAndText.Add(lineId)
                                Dim polyEnt As Polyline = actrans.GetObject(lineId, OpenMode.ForWrite)
                                polyEnt.Highlight()
                                polyEnt.DowngradeOpen()
                            End If

                            displayTextHandle = oConnectionProperties.GetOtherSideDisplayTextHandle(id)
                            If Not displayTextHandle = "" Then
                                lineId = GetObjectIDFromHandle(displayTextHandle)

                                HighlightedConnectionsAndText.Add(lineId)
                                Dim polyEnt As MText = actrans.GetObject(lineId, OpenMode.ForWrite)
                                polyEnt.Highlight()
                                polyEnt.DowngradeOpen()
                            End If
                        ElseIf id.ObjectClass.DxfName.Equals("LWPOLYLINE") Then
                            Dim conLine As Polyline = actrans.GetObject(id, OpenMode.ForRead)
                            displayTextHandle = oConnectionProperties.GetHandleOfDisplayText(conLine)
                            Dim textId As ObjectId = GetObjectIDFromHandle(displayTextHandle)
                            If Not textId.IsNull Then
                                HighlightedConnectionsAndText.Add(textId)
                                Dim polyEnt As MText = actrans.GetObject(textId, OpenMode.ForWrite)
                                polyEnt.Highlight()
                                polyEnt.DowngradeOpen()

                                displayTextHandle = oConnectionProperties.GetOtherSideDisplayTextHandle(textId)
                                If Not displayTextHandle = "" Then
                                    textId = GetObjectIDFromHandle(displayTextHandle)
                                    HighlightedConnectionsAndText.Add(textId)
                                    polyEnt = actrans.GetObject(textId, OpenMode.ForWrite)
                                    polyEnt.Highlight()
                                    polyEnt.DowngradeOpen()
                                End If
                            End If
                        End If
                    End If
                Next
                actrans.Commit()
            Catch ex As Exception
                actrans.Abort()
            End Try

        End Using
    End Sub

    Private Sub UnhighlightLinkedConnectionAndText()
        Dim oConnectionProperties As HyDrawCAD_Connections.ConnectionProperties = New HyDrawCAD_Connections.ConnectionProperties(oDocument)

        Using actrans As Transaction = oDocument.TransactionManager.StartTransaction
            Try
                ' Highlighting is a display state only, so objects are opened briefly for write to
                ' undo it. The list is emptied in Finally even if one id fails.
                For Each id As ObjectId In HighlightedConnectionsAndText
                    If id.IsNull = False Then
                        Dim obj As Entity = actrans.GetObject(id, OpenMode.ForWrite)
                        obj.Unhighlight()
                        obj.DowngradeOpen()
                    End If
                Next
                actrans.Commit()
            Catch ex As Exception
                actrans.Abort()
            Finally
                HighlightedConnectionsAndText = New ObjectIdCollection
            End Try
        End Using

    End Sub

    Private Function IspartListtable(ByVal oEntity As Table) As Boolean
        Const RegAppName As String = "VESTHyDrawPartsList"
        ' A table counts as a parts list when it carries VESTHyDrawPartsList xdata. The port, hose
        ' and connector checks below test their own application names the same way.
        Dim reBuf As ResultBuffer = oEntity.GetXDataForApplication(RegAppName)
        If reBuf Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Function IsportListtable(ByVal oEntity As Table) As Boolean
        Const RegAppName As String = "VESTHyDrawPortsList"
        Dim reBuf As ResultBuffer = oEntity.GetXDataForApplication(RegAppName)
        If reBuf Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Function IsHoseListtable(ByVal oEntity As Table) As Boolean
        Const RegAppName As String = "VESTHyDrawHoseList"
        Dim reBuf As ResultBuffer = oEntity.GetXDataForApplication(RegAppName)
        If reBuf Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Function IsConnectorListtable(ByVal oEntity As Table) As Boolean
        Const RegAppName As String = "VESTHyDrawConnectorList"
        Dim reBuf As ResultBuffer = oEntity.GetXDataForApplication(RegAppName)
        If reBuf Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Function IsStack(ByVal oEntity As BlockReference) As Boolean
        ' A symbol counts as stacked when it carries any StackData xdata, whatever that data
        ' contains.
        Dim reBuf As ResultBuffer = oEntity.GetXDataForApplication("StackData")
        If reBuf Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
End Class
