' Each public Attach or DeAttach method passes a fixed menu name and object class to Attach or
' Detach, and moMenus is keyed by that name. The key has to be the name because several menus
' share one class: three are on BlockReference and four on Table. A menu's item does one of three
' things: it posts a command string to the active drawing, regenerates the drawing, or changes the
' selection. Detaching works only through the instance that attached the menu, since only that
' instance holds the menu object.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows

''' <summary>
''' The right-click menus of the program's objects, attached while such an object is selected:
''' symbols and connection lines (Properties: the property palette), stacked symbols (Select Stack:
''' the symbols of the stack), jumping references (Go To Connection), parts lists (Parts List: the
''' parts list command) and port, hose and connector lists (Regenerate). Each menu is added once and
''' removed when detached.
''' </summary>
Public Class HyDrawContextMenu

    ''' <summary>
    ''' An entry is added only after its menu is registered with the application and removed only
    ''' after it is unregistered.
    ''' </summary>
    Private ReadOnly moMenus As New Dictionary(Of String, ContextMenuExtension)

    ''' <summary>Adds the named menu for the objects of a type, unless it is attached already.</summary>
    Private Sub Attach(ByVal sName As String, ByVal oType As Type, ByVal sItem As String, ByVal oAction As Action)
        ' Calling Attach again with a name already present does nothing, so a menu is never
        ' registered twice.
        If moMenus.ContainsKey(sName) Then Exit Sub
        Dim oMenu As New ContextMenuExtension With {.Title = "HyDraw " & sName}
        Dim oItem As New MenuItem(sItem)
        ' The sender and event arguments are ignored; the click only runs the captured action.
        AddHandler oItem.Click, Sub(s, e) oAction()
        oMenu.MenuItems.Add(oItem)
        ' The menu is registered for the whole runtime class, so it appears for every object of
        ' that class.
        Application.AddObjectContextMenuExtension(RXClass.GetClass(oType), oMenu)
        moMenus.Add(sName, oMenu)
    End Sub

    Private Sub Detach(ByVal sName As String, ByVal oType As Type)
        Dim oMenu As ContextMenuExtension = Nothing
        ' Detaching a name that is not attached, or already detached, does nothing.
        If Not moMenus.TryGetValue(sName, oMenu) Then Exit Sub
        ' Removal needs the same ContextMenuExtension instance that was added, which is why
        ' moMenus keeps it.
        Application.RemoveObjectContextMenuExtension(RXClass.GetClass(oType), oMenu)
        moMenus.Remove(sName)
    End Sub

    Private Shared Sub Send(ByVal sCommand As String)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' The callers' strings end with a space, which finishes the command as Enter would; the
        ' call activates the document and echoes the command.
        If oDoc IsNot Nothing Then oDoc.SendStringToExecute(sCommand, True, False, True)
    End Sub

    Private Shared Sub Regenerate()
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        If oDoc IsNot Nothing Then oDoc.Editor.Regen()
    End Sub

    ''' <summary>Selects the symbols of the selected symbol's stack (its StackData handles).</summary>
    Private Shared Sub SelectStack()
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        If oDoc Is Nothing Then Exit Sub
        Dim oPicked As PromptSelectionResult = oDoc.Editor.SelectImplied()
        If oPicked.Status <> PromptStatus.OK Then Exit Sub
        Dim oIds As New List(Of ObjectId)
        Using oTrans As OpenCloseTransaction = oDoc.Database.TransactionManager.StartOpenCloseTransaction()
            ' Only the first picked object is read. An object without StackData leaves the
            ' selection unchanged.
            Dim oData As ResultBuffer = oTrans.GetObject(oPicked.Value.GetObjectIds()(0), OpenMode.ForRead).GetXDataForApplication("StackData")
            If oData Is Nothing Then Exit Sub
            For Each oValue As TypedValue In oData
                Dim lHandle As Long, oId As ObjectId
                ' The leading application-name item and any non-string value are skipped. A string
                ' such as "4711" becomes the handle 4711.
                If oValue.TypeCode <> CInt(DxfCode.ExtendedDataAsciiString) OrElse Not Long.TryParse(CStr(oValue.Value), lHandle) Then Continue For
                oId = HyDrawCommands.IdOfHandle(oDoc.Database, lHandle)
                ' Handles with no object, or with an erased object, are dropped.
                If Not oId.IsNull AndAlso Not oId.IsErased Then oIds.Add(oId)
            Next
        End Using
        ' When no handle resolves, the current selection stays as it was.
        If oIds.Count > 0 Then oDoc.Editor.SetImpliedSelection(oIds.ToArray())
    End Sub

    Public Sub AttachBlkContextMenu()
        Attach("Symbol", GetType(BlockReference), "Properties", Sub() Send("PropertyManager "))
    End Sub

    Public Sub DeAttachBlkContextMenu()
        Detach("Symbol", GetType(BlockReference))
    End Sub

    Public Sub AttachConnContextMenu()
        Attach("Connection", GetType(Polyline), "Properties", Sub() Send("PropertyManager "))
    End Sub

    Public Sub DeAttachConnContextMenu()
        Detach("Connection", GetType(Polyline))
    End Sub

    Public Sub AttachStackContextMenu()
        Attach("Stack", GetType(BlockReference), "Select Stack", AddressOf SelectStack)
    End Sub

    Public Sub DeAttachStackContextMenu()
        Detach("Stack", GetType(BlockReference))
    End Sub

    Public Sub AttachJumpingReferenceContextMenu()
        Attach("Jumping Reference", GetType(BlockReference), "Go To Connection", AddressOf HyDrawCommands.JumpToConnection)
    End Sub

    Public Sub DeAttachJumpingReferenceContextMenu()
        Detach("Jumping Reference", GetType(BlockReference))
    End Sub

    Public Sub AttachAutoUpdatePartListContextMenu()
        Attach("Parts List", GetType(Table), "Parts List", Sub() Send("HyDrawPartsList "))
    End Sub

    Public Sub DeAttachAutoUpdatePartListContextMenu()
        Detach("Parts List", GetType(Table))
    End Sub

    Public Sub AttachAutoUpdatePortListContextMenu()
        ' The port, hose and connector list menus share the Regenerate action, but their names
        ' differ, so each is attached and detached on its own.
        Attach("Port List", GetType(Table), "Regenerate", AddressOf Regenerate)
    End Sub

    Public Sub DeAttachAutoUpdatePortListContextMenu()
        Detach("Port List", GetType(Table))
    End Sub

    Public Sub AttachAutoUpdateHoseListContextMenu()
        Attach("Hose List", GetType(Table), "Regenerate", AddressOf Regenerate)
    End Sub

    Public Sub DeAttachAutoUpdateHoseListContextMenu()
        Detach("Hose List", GetType(Table))
    End Sub

    Public Sub AttachAutoUpdateConnectorListContextMenu()
        Attach("Connector List", GetType(Table), "Regenerate", AddressOf Regenerate)
    End Sub

    Public Sub DeAttachAutoUpdateConnectorListContextMenu()
        Detach("Connector List", GetType(Table))
    End Sub

End Class
