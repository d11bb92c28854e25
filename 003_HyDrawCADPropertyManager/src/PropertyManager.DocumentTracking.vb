Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_CommonFunction
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

#Region " Import References "
    ''' <summary>
    ''' The resource manager is shared by every instance; if this is never called, the constructor
    ''' creates a default one.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub
#End Region

#Region " Delcarations "
    ''' <summary>
    ''' The system object of the active drawing, looked up in HyDrawObjectsManager.HyDSystemCol by
    ''' the drawing window's handle. The Add functions below append to its collections, so it must
    ''' be set before ReadSymbolProperties is called.
    ''' </summary>
    Private WithEvents oHydrwSystem As HyDrawSystem.HyDSystem
    Private WithEvents oDocument As Document

    ''' <summary>
    ''' Holds exactly two entries, indexes 0 and 1, which RefreshPropertyMngr fills with the two
    ''' registered application names for the selection filter.
    ''' </summary>
    Private acTypValAr(1) As TypedValue
    Private SystemPropGridPopulated As Boolean = False
    Private ValidOnlineDataUser As Boolean = False

    Private WithEvents mvarComponent As HyDrawSystem.Component

    ''' <summary>
    ''' Cleared after a single selected symbol has been loaded into the item grid.
    ''' </summary>
    Public UpdateSystemAccessory As Boolean = False

    ''' <summary>
    ''' Ten tooltip strings, indexes 0 to 9; SetToolTips fills them in a fixed order and both grids
    ''' receive the same array.
    ''' </summary>
    Private oToolTips(9) As String
    Private IsEvalVersion As Boolean = False
#End Region


    ''' <summary>
    ''' Subscribes to document-collection and objects-manager events first, so later drawing
    ''' switches are tracked even when no drawing is open yet. The per-document helpers are built
    ''' only when an MDI active document exists.
    ''' </summary>
    Sub New()
        InitializeComponent()

        oWindows = Application.MainWindow
        Dim oUtility As New CUtility

        HyDrawPropertyGrid.SymbolLibraryPathString = oUtility.SymbolLibraryPath

        oDocsManager = Application.DocumentManager
        ModifiedObjects = New ObjectIdCollection

        AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        AddHandler oDocsManager.DocumentToBeDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        AddHandler oDocsManager.DocumentToBeDeactivated, AddressOf oDocsManager_DocumentToBeDeactivated

        AddHandler HyDrawObjectsManager.ActiveHyDrawSystemUpdated, AddressOf ActiveHyDrawSystemUpdated
        AddHandler HyDrawObjectsManager.BlockEditingCommandEnded, AddressOf BlockEditingCommandEnded

        oDocument = Application.DocumentManager.MdiActiveDocument
        If oDocument IsNot Nothing Then
            DrgSetting = CUtility.ReadData(oDocument)
            oTransactionManager = oDocument.Database.TransactionManager
            oSymbolProperty = New HyDrawCAD_InsertSymbol.SymbolProperty(oDocument)
            oConnectionProperty = New HyDrawCAD_Connections.ConnectionProperties(oDocument)

            ' The idle handler is attached only to the current document's editor; the deactivate
            ' and destroy handlers remove it and BecameCurrent attaches it to the new document.
            AddHandler oDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState

            If HyDrawObjectsManager.HyDSystemCol.ContainsKey(oDocument.Window.Handle) Then
                oHydrwSystem = HyDrawObjectsManager.HyDSystemCol(oDocument.Window.Handle)
            End If
        End If

        ' Lets the grids be updated from AutoCAD event callbacks without Windows Forms raising its
        ' cross-thread exception.
        CheckForIllegalCrossThreadCalls = False


        If resManager Is Nothing Then resManager = New VestLocalization.ResManager
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

        ' The caption is read after the resource manager has been ensured, so it is never read
        ' from a null manager.
        Caption = resManager.GetString("HyDrawPropertyManager")
    End Sub

#Region " Autocad Application Method "

    ''' <summary>
    ''' Runs each time the editor becomes idle and reloads the item grid from the current selection.
    ''' </summary>
    Private Sub onEnteringQuiescentState(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If oDocument Is Nothing Then Exit Sub
            If oDocument.Database Is Nothing Then Exit Sub
            ' Repopulates only when more than 0.5 seconds have passed since LastPopultedTime, both
            ' read as seconds since midnight. The second test handles the clock passing midnight:
            ' at 23:59:59.9 against 00:00:00.1, LastPopultedTime is larger than now, so the list
            ' is reloaded.
            If Now.TimeOfDay.TotalSeconds - LastPopultedTime.TotalSeconds > 0.5 Or LastPopultedTime.TotalSeconds > Now.TimeOfDay.TotalSeconds Then
                CommandInProgress = ""
                PopulateSelectionList(False)
            End If
        Catch ex As Exception
            HyDrawPropertyManager.Log("PM onEnteringQuiescentState " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the transaction manager, the symbol and connection helpers, and the system object to
    ''' the drawing that just became active. Any exception is swallowed, so if a step fails, the
    ''' idle handler is not attached to that drawing.
    ''' </summary>
    Private Sub oDocsManager_BecameCurrent(sender As Object, e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Exit Sub
        If e.Document.IsActive Then
            Try
                oDocument = e.Document
                oTransactionManager = oDocument.Database.TransactionManager
                oSymbolProperty = New HyDrawCAD_InsertSymbol.SymbolProperty(oDocument)
                oConnectionProperty = New HyDrawCAD_Connections.ConnectionProperties(oDocument)

                If HyDrawObjectsManager.HyDSystemCol.ContainsKey(oDocument.Window.Handle) Then
                    ' Cleared first so that a failed lookup leaves no system from the previously
                    ' active drawing bound.
                    oHydrwSystem = Nothing
                    If Not oSymbolProperty.IsRefEditMode(oDocument) Then
                        oHydrwSystem = HyDrawObjectsManager.HyDSystemCol(oDocument.Window.Handle)
                    Else
                        ' In reference-edit mode, the system comes from the sub-system object
                        ' rather than from the window handle.
                        Dim SubSystemObjId As ObjectId = GetSubSystemObjId()
                        oHydrwSystem = HyDrawObjectsManager.GetHyDrawSystemForSubSystem(SubSystemObjId)
                    End If
                    HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
                    PopulateSelectionList(False)
                Else
                    ' If no system is registered for this window, only the system grid is rebound,
                    ' with a status message shown while it runs.
                    Dim oCommand As New CCommand
                    oCommand.ShowStatusMessage(resManager.GetString("Updating") + " " + resManager.GetString("HyDrawPropertyManager"))
                    PopulatePropertyManager()
                    oCommand.HideStausMessage()
                    oCommand = Nothing
                End If

                AddHandler oDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
            Catch

            End Try
        End If
    End Sub

    Private Sub oDocsManager_DocumentToBeDestroyed(sender As Object, e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Exit Sub
        If oDocument Is Nothing Then Exit Sub
        If oDocument.Database Is Nothing Then Exit Sub
        ' Drawings are matched by Name; the handler is removed only when the closing drawing is
        ' the one this panel tracks.
        If e.Document.Name = oDocument.Name Then RemoveHandler oDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
    End Sub

    Private Sub oDocsManager_DocumentToBeDeactivated(sender As Object, e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Exit Sub
        If oDocument Is Nothing Then Exit Sub
        If oDocument.Database Is Nothing Then Exit Sub
        If e.Document.Name = oDocument.Name Then RemoveHandler oDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
    End Sub

#End Region

    ''' <summary>
    ''' Only the section name "ENVELOPE" is handled, compared in upper case, so "Envelope" also
    ''' matches. Other sections leave the system unchanged, but the grid is still reassigned so it
    ''' redraws.
    ''' </summary>
    Public Sub DeleteFromHyDrawSystemTab(Section As String, SymbolNameID As String)
        oHydrwSystem = HyDrawPropertyGridSystem.SelectedObject
        If Section.ToUpperInvariant = "ENVELOPE" Then oHydrwSystem.Envelopes.RemoveItembyNameID(SymbolNameID)
        HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
    End Sub

    ''' <summary>
    ''' Rereads the system accessories and then passes every entity matching the extended-data
    ''' filter to HyDrawObjectsManager.UpdateActiveHyDrawSystem. The transaction is committed on
    ''' success, aborted on any exception and disposed in every case.
    ''' </summary>
    Public Sub RefreshPropertyMngr()
        Dim oCommand As New CCommand
        oCommand.ShowStatusMessage(resManager.GetString("LoadingHyDrawPropertyManager"))
        Dim oTransaction As Transaction = oTransactionManager.StartTransaction()
        Try
            Dim acCurDb As Database = oDocument.Database
            Dim oEditor As Editor = oDocument.Editor
            With oSymbolProperty
                Dim acBlkTbl As BlockTable
                Dim eEntities() As ObjectId
                Dim nRes As PromptSelectionResult
                Dim oSelectionSet As SelectionSet

                oHydrwSystem.Accessories.RemoveAll()
                .ReadSystemAccessory(oHydrwSystem)

                ' The filter matches on the two registered application names in the entities'
                ' extended data.
                acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 0)
                acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawEnv"), 1)
                acSelFtr = New SelectionFilter(acTypValAr)

                nRes = oEditor.SelectAll(acSelFtr)
                acBlkTbl = DirectCast(oTransaction.GetObject(acCurDb.BlockTableId, OpenMode.ForRead), BlockTable)

                oSelectionSet = nRes.Value
                If nRes.Status = PromptStatus.OK Then
                    oSelectionSet = nRes.Value
                End If

                ' If SelectAll returns no selection set, the item grid is cleared and no entity is
                ' passed on.
                If oSelectionSet Is Nothing Then
                    HyDrawPropertyGrid.SelectedObject = Nothing
                Else
                    eEntities = oSelectionSet.GetObjectIds()
                    For Each oEntID As ObjectId In eEntities
                        HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntID)
                    Next
                End If
            End With
            HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
            oTransaction.Commit()
        Catch
            oTransaction.Abort()
        Finally
            oTransaction.Dispose()
        End Try
        oCommand.HideStausMessage()
        oCommand = Nothing
    End Sub

    ''' <summary>
    ''' Remembers an object only when exactly one is pre-selected. For example, with three objects
    ''' selected, SelectedSymID stays ObjectId.Null and the tab is not changed.
    ''' </summary>
    Public Sub ShowPropertyMngr()
        oSymbolProperty = New HyDrawCAD_InsertSymbol.SymbolProperty(oDocument)
        oConnectionProperty = New HyDrawCAD_Connections.ConnectionProperties(oDocument)
        Dim SelectedSymID As ObjectId
        Dim res As PromptSelectionResult = oDocument.Editor.SelectImplied()
        If res.Status = PromptStatus.OK Then
            If res.Value.GetObjectIds.Length = 1 Then
                SelectedSymID = res.Value.GetObjectIds(0)
            End If
        End If
        PopulatePropertyManager()
        If Not SelectedSymID.IsNull Then
            ' Switches to the second tab and sets the same object as the implied selection again,
            ' so the next selection pass loads it into the item grid.
            TabControl1.SelectedIndex = 1
            Dim SelectedObjID(0) As ObjectId
            SelectedObjID(0) = SelectedSymID
            oDocument.Editor.SetImpliedSelection(SelectedObjID)
        End If
    End Sub

    ''' <summary>
    ''' The array indexes must match the order the grids expect, for example index 8 for line size
    ''' and index 9 for port operating parameters.
    ''' </summary>
    Private Sub SetToolTips()
        oToolTips(0) = resManager.GetString("SelectfromLibrary_ToolTip")
        oToolTips(1) = resManager.GetString("SavetoLibrary_ToolTip")

        oToolTips(2) = resManager.GetString("EditdesignNote_ToolTip")

        oToolTips(3) = resManager.GetString("AddNew_ToolTip")
        oToolTips(4) = resManager.GetString("DeleteSelectedItem_ToolTip")

        oToolTips(5) = resManager.GetString("ExcludeInPartsList_ToolTip")
        oToolTips(6) = resManager.GetString("ConfigureModelCode_ToolTip")
        oToolTips(7) = resManager.GetString("CompleteCartridgeInformation_ToolTip")

        oToolTips(8) = resManager.GetString("LineSize_ToolTip")
        oToolTips(9) = resManager.GetString("EditPortOperatingParameters_ToolTip")


        HyDrawPropertyGrid.SetToolTips(oToolTips)
        HyDrawPropertyGridSystem.SetToolTips(oToolTips)
    End Sub

    ''' <summary>
    ''' Binds the system grid to whatever oHydrwSystem currently holds; any exception is ignored.
    ''' </summary>
    Private Sub PopulatePropertyManager()
        Try
            CheckForIllegalCrossThreadCalls = False

            HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
            SystemPropGridPopulated = True
        Catch ex As Exception

        End Try
    End Sub

#Region " HyDrawCad Methods "


    ''' <summary>
    ''' Classifies the entity and builds the matching system object. For a valid symbol, the
    ''' component-type text "PORT" is checked first, then envelope, then connector, and anything
    ''' else becomes a component; none-component symbols give Nothing. For other entities,
    ''' connection lines are checked before envelopes. Each call appends a new object, so reading
    ''' the same entity twice adds it twice. Any exception, including a missing system, returns
    ''' Nothing.
    ''' </summary>
    Public Function ReadSymbolProperties(oEntity As Entity) As Object
        Try
            If oSymbolProperty.IsValidSymbol(oEntity) Then
                Dim PropSource As String = oSymbolProperty.GetComponentType(oEntity)
                If Not oSymbolProperty.IsNoneComponentSymbol(oEntity) Then
                    If PropSource.ToUpperInvariant = "PORT" Then
                        Return AddPort(oEntity)
                    ElseIf oSymbolProperty.IsEnvelope(oEntity) Then
                        Return AddEnvelope(oEntity)
                    ElseIf oSymbolProperty.IsHyDrawConnector(oEntity) Then
                        Return AddConnection(oEntity)
                    Else
                        Return AddComponent(oEntity)
                    End If
                End If
            Else
                If oConnectionProperty.IsValidConnectionLine(oEntity) Then
                    Return AddConnection(oEntity)
                ElseIf oSymbolProperty.IsEnvelope(oEntity) Then
                    Return AddEnvelope(oEntity)
                End If
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Private Function AddConnection(oEntity As Entity) As HyDrawSystem.Connection
        Dim oConnection As New HyDrawSystem.Connection
        ' The entity must be a Polyline; any other type raises an invalid-cast exception, which
        ' ReadSymbolProperties turns into a Nothing result.
        oConnectionProperty.ReadData(DirectCast(oEntity, Polyline), oConnection)
        oHydrwSystem.Connections.Add(oConnection)
        Return oConnection
    End Function

    Private Function AddPort(oEntity As Entity) As HyDrawSystem.Port
        Dim oPort As New HyDrawSystem.Port
        oSymbolProperty.ReadData(oEntity, oPort)
        oHydrwSystem.Ports.Add(oPort)
        Return oPort
    End Function

    Private Function AddEnvelope(oEntity As Entity) As HyDrawSystem.Envelope
        Dim oEnvelope As New HyDrawSystem.Envelope
        oSymbolProperty.ReadData(oEntity, oEnvelope)
        oHydrwSystem.Envelopes.Add(oEnvelope)
        Return oEnvelope
    End Function

    Private Function AddComponent(oEntity As Entity) As HyDrawSystem.Component
        ' Unlike the other Add functions, the new component is kept in the WithEvents field,
        ' replacing the one held before; only the most recently read component can raise events
        ' through it.
        mvarComponent = New HyDrawSystem.Component
        oSymbolProperty.ReadData(oEntity, mvarComponent)
        oHydrwSystem.Components.Add(mvarComponent)
        Return mvarComponent
    End Function

#End Region

    ''' <summary>
    ''' Decodes the bytes as ASCII, so each byte above 127 becomes a question mark.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes As Byte()) As String
        Dim Result As String
        Dim Encoding As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()

        Result = Encoding.GetString(dBytes)

        Return Result
    End Function

#Region " Populate PropertyManager Grid "


    ''' <summary>
    ''' Loads the item grid from the editor's implied selection. One object is read through
    ''' PopulateSymbolProperty; several objects are matched against the system by handle; an empty
    ''' or failed selection clears the grid. Every call in this file passes False.
    ''' </summary>
    Private Sub PopulateSelectionList(IgnoreSelectionMethod As Boolean)
        Try

            lblHelp.Text = ""

            HyDrawPropertyGrid.AcessoryGridVisible = True


            Dim oEditor As Editor = oDocument.Editor
            Dim nRes As PromptSelectionResult = oEditor.SelectImplied()
            Dim oSelectionSet As SelectionSet
            If (nRes.Status = PromptStatus.OK) Then
                oSelectionSet = nRes.Value
                If oSelectionSet.Count = 1 Then
                    ' When PICKADD is not 0, a single selected object is loaded only if the grid
                    ' is empty, so the object already shown stays in place.
                    If Application.GetSystemVariable("PICKADD") <> 0 Then
                        If HyDrawPropertyGrid.SelectedObject IsNot Nothing Then
                            'Exit if Property Manager is already populated
                            Exit Sub
                        End If
                    End If
                    CurrentSymbolID = oSelectionSet(0).ObjectId
                    ' Objects picked non-graphically are loaded only when IgnoreSelectionMethod is
                    ' True.
                    If oSelectionSet(0).SelectionMethod <> SelectionMethod.NonGraphical Or IgnoreSelectionMethod Then
                        PopulateSymbolProperty(CurrentSymbolID, True)
                        If UpdateSystemAccessory Then UpdateSystemAccessory = False
                    End If
                ElseIf oSelectionSet.Count > 1 Then

                    Dim IsItemsMultiSelected As Boolean = False
                    Dim oEntsInfos() As Object

                    For Idx As Integer = 0 To oSelectionSet.Count - 1
                        CurrentSymbolID = oSelectionSet(Idx).ObjectId
                        ' Entities the system does not know by handle value are skipped; if none
                        ' match, the array stays Nothing and the grid is cleared.
                        Dim oCurItem As Object = oHydrwSystem.GetItembyID(CurrentSymbolID.Handle.Value)
                        If oCurItem IsNot Nothing Then
                            If oEntsInfos Is Nothing Then
                                ReDim Preserve oEntsInfos(0)
                            Else
                                ' Grows the array by one: a length of 2 becomes an upper bound of
                                ' 2, that is a length of 3, and the new item goes into the last
                                ' slot.
                                ReDim Preserve oEntsInfos(oEntsInfos.Length)
                            End If
                            oEntsInfos(oEntsInfos.Length - 1) = oCurItem
                        End If
                    Next
                    HyDrawPropertyGrid.SelectedObjects = oEntsInfos
                Else
                    If HyDrawPropertyGrid.SelectedObject IsNot Nothing Then
                        HyDrawPropertyGrid.SelectedObject = Nothing
                        HyDrawPropertyGrid.SelectedObjects = Nothing
                    End If
                End If
            Else
                If HyDrawPropertyGrid.SelectedObject IsNot Nothing Then
                    HyDrawPropertyGrid.SelectedObject = Nothing
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the accessories before rereading them, so repeated calls do not duplicate entries.
    ''' The system grid is then rebound to show the result.
    ''' </summary>
    Friend Sub PopulateSystemAccessories()
        Try
            oHydrwSystem.Accessories.RemoveAll()

            oSymbolProperty.ReadSystemAccessory(oHydrwSystem)
            HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
        Catch ex As Exception
        End Try

    End Sub

#End Region

End Class
