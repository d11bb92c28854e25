Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection

''' <summary>
''' The property palette's control: two grids, one above the other. Given an item of the model
''' (SelectedObject: a component, port, envelope or connection), the upper grid shows its item ID,
''' assembly ID, balloon type, line kind, model data, design data and display texts, and the lower
''' grid its accessories, documents and CAD files; given several items (SelectedObjects), the upper
''' grid shows the rows they have in common; given the system (a HyDSystem), the upper grid lists
''' its components, envelopes, ports and connections (each opens to its rows) and the lower grid the
''' system's accessories (with the lower grid hidden, the upper one lists them and has their
''' buttons). An edit in a grid sets the value and raises the matching change event of the item's
''' system. The buttons above each grid raise the events named after them.
''' </summary>
Public Class HyDrawPropertyGrid
    Inherits UserControl

    Public Event ModelDataSaveButtonClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event NoteButtonClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ConnectionLineSize(ByVal sender As Object, ByVal e As EventArgs)
    Public Event EditPortConnectionData(ByVal sender As Object, ByVal e As EventArgs)
    Public Event IncludeInPartListClick(ByVal checkedstatus As Boolean)
    Public Event PluggedPortClick(ByVal checkedstatus As Boolean)
    Public Event AccessoryNewButtonClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event AccessorySaveButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object)
    Public Event CADFilesFetchButtonClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event CADFilesDeleteButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object)
    Public Event DocumentFetchButtonClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DocumentDeleteButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object)
    Public Event PropGridEnter(ByVal sender As Object, ByVal e As GridItem)
    Public Event SelectedGridItemChanged(ByVal sender As Object, ByVal e As SelectedGridItemChangedEventArgs)
    ''' <summary>
    ''' A row of the upper grid picked by the user (not by the program), with that row.
    ''' </summary>
    Public Event PropGridMouseClick(ByVal sender As Object, ByVal e As GridItem)
    Public Event SystemAccessoryNewFetchButtonClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event SystemAccessoryFetchButtonClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event SystemAccessorySaveButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object)
    Public Event SystemAccessoryDeleteButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object)

    Private ReadOnly oSplit As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
    Private ReadOnly tsItem As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden, .LayoutStyle = ToolStripLayoutStyle.Flow}
    Private ReadOnly tsLinks As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden, .LayoutStyle = ToolStripLayoutStyle.Flow}
    Friend ReadOnly ItemGrid As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False, .HelpVisible = False}
    Friend ReadOnly LinksGrid As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False, .HelpVisible = False}

    Private ReadOnly btnModelFetch As ToolStripButton = Button(tsItem, "Library")
    Private ReadOnly btnModelSave As ToolStripButton = Button(tsItem, "Save")
    Private ReadOnly btnNote As ToolStripButton = Button(tsItem, "Note")
    Private ReadOnly btnIncludeInPartList As ToolStripButton = Button(tsItem, "Parts list")
    Private ReadOnly btnLineSize As ToolStripButton = Button(tsItem, "Line size")
    Private ReadOnly btnPortData As ToolStripButton = Button(tsItem, "Port data")
    Private ReadOnly btnPlugged As ToolStripButton = Button(tsItem, "Plugged")
    Private ReadOnly btnNew As ToolStripButton = Button(tsLinks, "New")
    Private ReadOnly btnFetch As ToolStripButton = Button(tsLinks, "Fetch")
    Private ReadOnly btnSave As ToolStripButton = Button(tsLinks, "Save")
    Private ReadOnly btnCADFile As ToolStripButton = Button(tsLinks, "CAD file")
    Private ReadOnly btnDocument As ToolStripButton = Button(tsLinks, "Document")
    Private ReadOnly btnDelete As ToolStripButton = Button(tsLinks, "Delete")

    Private oSelectedObject As Object
    Private aSelectedObjects As Object()
    Private bModelFetchVisible As Boolean = True
    Private bModelSaveVisible As Boolean = True
    Private bIncludeVisible As Boolean = True
    Private bEnvelopeGridVisible As Boolean = True
    ''' <summary>
    ''' True while the program itself fills or selects rows, so that only the user's picks count
    ''' as clicks.
    ''' </summary>
    Private bProgrammatic As Boolean

    Public Sub New()
        btnIncludeInPartList.CheckOnClick = True
        btnPlugged.CheckOnClick = True
        btnModelFetch.Enabled = False
        oSplit.Panel1.Controls.Add(ItemGrid)
        oSplit.Panel1.Controls.Add(tsItem)
        oSplit.Panel2.Controls.Add(LinksGrid)
        oSplit.Panel2.Controls.Add(tsLinks)
        Controls.Add(oSplit)
        AddHandler btnModelSave.Click, Sub(s, e) RaiseEvent ModelDataSaveButtonClick(Me, e)
        AddHandler btnNote.Click, Sub(s, e) RaiseEvent NoteButtonClick(Me, e)
        AddHandler btnLineSize.Click, Sub(s, e) RaiseEvent ConnectionLineSize(Me, e)
        AddHandler btnPortData.Click, Sub(s, e) RaiseEvent EditPortConnectionData(Me, e)
        AddHandler btnIncludeInPartList.Click, Sub(s, e) RaiseEvent IncludeInPartListClick(btnIncludeInPartList.Checked)
        AddHandler btnPlugged.Click, Sub(s, e) RaiseEvent PluggedPortClick(btnPlugged.Checked)
        AddHandler btnNew.Click, AddressOf NewClick
        AddHandler btnFetch.Click, Sub(s, e) RaiseEvent SystemAccessoryFetchButtonClick(Me, e)
        AddHandler btnSave.Click, AddressOf SaveClick
        AddHandler btnCADFile.Click, Sub(s, e) RaiseEvent CADFilesFetchButtonClick(Me, e)
        AddHandler btnDocument.Click, Sub(s, e) RaiseEvent DocumentFetchButtonClick(Me, e)
        AddHandler btnDelete.Click, AddressOf DeleteClick
        AddHandler ItemGrid.SelectedGridItemChanged, AddressOf ItemGrid_SelectedGridItemChanged
        AddHandler ItemGrid.Enter, Sub(s, e) RaiseEvent PropGridEnter(Me, ItemGrid.SelectedGridItem)
        ShowButtons()
    End Sub

    Private Shared Function Button(ByVal oStrip As ToolStrip, ByVal sText As String) As ToolStripButton
        Dim oButton As New ToolStripButton(sText) With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        oStrip.Items.Add(oButton)
        Return oButton
    End Function

#Region "Properties"

    ''' <summary>
    ''' The item or system shown (the first of SelectedObjects when several are).
    ''' </summary>
    <Browsable(False)>
    Public Property SelectedObject As Object
        Get
            Return oSelectedObject
        End Get
        Set(ByVal value As Object)
            oSelectedObject = value
            aSelectedObjects = Nothing
            Refill()
        End Set
    End Property

    ''' <summary>
    ''' Several items shown at once (Nothing when one or none is).
    ''' </summary>
    <Browsable(False)>
    Public Property SelectedObjects As Object()
        Get
            Return aSelectedObjects
        End Get
        Set(ByVal value As Object())
            If value Is Nothing OrElse value.Length = 0 Then
                aSelectedObjects = Nothing
                If value IsNot Nothing Then oSelectedObject = Nothing
            Else
                aSelectedObjects = value
                oSelectedObject = value(0)
            End If
            Refill()
        End Set
    End Property

    Public Property AcessoryGridVisible As Boolean
        Get
            Return Not oSplit.Panel2Collapsed
        End Get
        Set(ByVal value As Boolean)
            oSplit.Panel2Collapsed = Not value
        End Set
    End Property

    Public Property ModelFetchButtonVisible As Boolean
        Get
            Return bModelFetchVisible
        End Get
        Set(ByVal value As Boolean)
            bModelFetchVisible = value
            ShowButtons()
        End Set
    End Property

    Public Property ModelSaveButtonVisible As Boolean
        Get
            Return bModelSaveVisible
        End Get
        Set(ByVal value As Boolean)
            bModelSaveVisible = value
            ShowButtons()
        End Set
    End Property

    ''' <summary>
    ''' Whether the item shown can be saved to the library (a component or port with model data).
    ''' </summary>
    Public Property ModelSaveButtonEnabled As Boolean
        Get
            Return btnModelSave.Enabled
        End Get
        Set(ByVal value As Boolean)
            btnModelSave.Enabled = value
        End Set
    End Property

    Public Property IncludeinPartListVisible As Boolean
        Get
            Return bIncludeVisible
        End Get
        Set(ByVal value As Boolean)
            bIncludeVisible = value
            ShowButtons()
        End Set
    End Property

    ''' <summary>
    ''' Whether the system's envelopes are listed.
    ''' </summary>
    Public Property EnvelopeGridVisible As Boolean
        Get
            Return bEnvelopeGridVisible
        End Get
        Set(ByVal value As Boolean)
            bEnvelopeGridVisible = value
        End Set
    End Property

    Public Property CompleteCartrigeInfoVisible As Boolean

    ''' <summary>
    ''' The symbol library folder (where the plugged and open port symbols are).
    ''' </summary>
    Public Property SymbolLibraryPathString As String = String.Empty

#End Region
#Region "Methods"

    ''' <summary>
    ''' The buttons' tooltips, by position: 0 select from library, 1 save to library, 2 design note,
    ''' 3 new, 4 delete, 5 parts list, 6 model code, 7 cartridge, 8 line size, 9 port data.
    ''' </summary>
    Public Sub SetToolTips(ByVal aToolTips As String())
        Dim aButtons As ToolStripItem() = {btnModelFetch, btnModelSave, btnNote, btnNew, btnDelete, btnIncludeInPartList, Nothing, Nothing, btnLineSize, btnPortData}
        For i As Integer = 0 To Math.Min(aButtons.Length, aToolTips.Length) - 1
            If aButtons(i) IsNot Nothing Then aButtons(i).ToolTipText = aToolTips(i)
        Next
        btnSave.ToolTipText = btnModelSave.ToolTipText
    End Sub

    ''' <summary>
    ''' The width of the grids' name column.
    ''' </summary>
    Public Sub SetSpliterDistance(ByVal iDistance As Integer)
        SetLabelWidth(ItemGrid, iDistance)
        SetLabelWidth(LinksGrid, iDistance)
    End Sub

    ''' <summary>
    ''' Selects the system's row of the item with that item ID (no click is raised).
    ''' </summary>
    Public Sub HighLightItem(ByVal ItemID As String)
        Dim oRow As GridItem = AllRows(ItemGrid).FirstOrDefault(Function(g) TypeOf g.Value Is ComponentBase AndAlso TypeOf g.PropertyDescriptor Is ObjectDescriptor AndAlso CType(g.Value, ComponentBase).Symbol.ItemID.Value = ItemID)
        If oRow Is Nothing Then Return
        bProgrammatic = True
        Try
            oRow.Select()
        Finally
            bProgrammatic = False
        End Try
    End Sub

    ''' <summary>
    ''' The rows of a grid, nested ones included.
    ''' </summary>
    Friend Shared Function AllRows(ByVal oGrid As PropertyGrid) As List(Of GridItem)
        Dim oRows As New List(Of GridItem)
        Dim oRoot As GridItem = oGrid.SelectedGridItem
        If oRoot Is Nothing Then oRoot = TryCast(GetType(PropertyGrid).GetField("root_grid_item", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(oGrid), GridItem)
        If oRoot Is Nothing Then Return oRows
        While oRoot.Parent IsNot Nothing
            oRoot = oRoot.Parent
        End While
        Dim oStack As New Stack(Of GridItem)
        oStack.Push(oRoot)
        While oStack.Count > 0
            Dim oRow As GridItem = oStack.Pop()
            oRows.Add(oRow)
            For Each oChild As GridItem In oRow.GridItems
                oStack.Push(oChild)
            Next
        End While
        Return oRows
    End Function

    ''' <summary>
    ''' Sets a grid's name column width (the grid view's splitter: SplitterPercent of the grid's
    ''' width in Mono's PropertyGrid, MoveSplitterTo in the .NET Framework's).
    ''' </summary>
    Friend Shared Sub SetLabelWidth(ByVal oGrid As PropertyGrid, ByVal iWidth As Integer)
        Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim oView As Object = If(GetType(PropertyGrid).GetField("property_grid_view", Flags), GetType(PropertyGrid).GetField("gridView", Flags))?.GetValue(oGrid)
        If oView Is Nothing Then Return
        Dim oPercent As PropertyInfo = oView.GetType().GetProperty("SplitterPercent", Flags)
        If oPercent IsNot Nothing Then
            oPercent.SetValue(oView, Math.Max(0.1, Math.Min(0.9, iWidth / Math.Max(1.0, CDbl(oGrid.Width)))))
        Else
            oView.GetType().GetMethod("MoveSplitterTo", Flags)?.Invoke(oView, New Object() {iWidth})
        End If
    End Sub

#End Region
#Region "Filling"

    ''' <summary>
    ''' Shows what is selected in both grids and the buttons that go with it.
    ''' </summary>
    Private Sub Refill()
        bProgrammatic = True
        Try
            If TypeOf oSelectedObject Is HyDSystem Then
                Dim oSystem As HyDSystem = oSelectedObject
                ItemGrid.SelectedObject = New SystemView(oSystem, bEnvelopeGridVisible, oSplit.Panel2Collapsed)
                LinksGrid.SelectedObject = New SystemAccessoriesView(oSystem)
                ' A heading picked, not the first item, so that a click on that item is a change too.
                AllRows(ItemGrid).FirstOrDefault(Function(g) g.GridItemType = GridItemType.Category)?.Select()
            ElseIf aSelectedObjects IsNot Nothing AndAlso aSelectedObjects.Length > 1 Then
                ItemGrid.SelectedObject = New ItemsView(aSelectedObjects.OfType(Of ComponentBase)())
                LinksGrid.SelectedObject = Nothing
            ElseIf TypeOf oSelectedObject Is ComponentBase Then
                ItemGrid.SelectedObject = New ItemView(oSelectedObject)
                LinksGrid.SelectedObject = New ItemLinksView(oSelectedObject)
            Else
                ItemGrid.SelectedObject = Nothing
                LinksGrid.SelectedObject = Nothing
            End If
        Finally
            bProgrammatic = False
        End Try
        ShowButtons()
    End Sub

    ''' <summary>
    ''' The buttons that apply: for one item those of its kind, for several the parts-list and
    ''' plugged-port switches, for the system its accessory buttons (above the upper grid when the
    ''' lower one is hidden).
    ''' </summary>
    Private Sub ShowButtons()
        Dim bSystem As Boolean = TypeOf oSelectedObject Is HyDSystem
        Dim oItem As ComponentBase = TryCast(oSelectedObject, ComponentBase)
        Dim bSeveral As Boolean = aSelectedObjects IsNot Nothing AndAlso aSelectedObjects.Length > 1
        Dim bOne As Boolean = oItem IsNot Nothing AndAlso Not bSeveral
        Dim bModel As Boolean = bOne AndAlso (TypeOf oItem Is Component OrElse TypeOf oItem Is Port)
        tsItem.Visible = oItem IsNot Nothing
        btnModelFetch.Visible = bModelFetchVisible AndAlso bOne
        btnModelSave.Visible = bModelSaveVisible AndAlso bModel
        btnModelSave.Enabled = bModel
        btnNote.Visible = bModel
        btnLineSize.Visible = bOne AndAlso TypeOf oItem Is Connection
        btnPortData.Visible = bModel
        Dim oInclude As PropertySpec = oItem?.InternalProperties.Item("IncludedinPartsList")
        btnIncludeInPartList.Visible = bIncludeVisible AndAlso oInclude IsNot Nothing
        btnIncludeInPartList.Checked = oInclude IsNot Nothing AndAlso IsTrue(oInclude.Value)
        Dim oSymbolName As PropertySpec = oItem?.InternalProperties.Item("SymbolName")
        btnPlugged.Visible = TypeOf oItem Is Port AndAlso oSymbolName IsNot Nothing AndAlso PlugKind(oSymbolName.Value) <> 0
        btnPlugged.Checked = oSymbolName IsNot Nothing AndAlso PlugKind(oSymbolName.Value) = 2
        tsLinks.Visible = bSystem OrElse bOne
        Dim oLinksPanel As SplitterPanel = If(bSystem AndAlso oSplit.Panel2Collapsed, oSplit.Panel1, oSplit.Panel2)
        If tsLinks.Parent IsNot oLinksPanel Then oLinksPanel.Controls.Add(tsLinks)
        btnNew.Visible = bSystem OrElse bOne
        btnFetch.Visible = bSystem
        btnSave.Visible = bSystem OrElse bOne
        btnCADFile.Visible = bOne
        btnDocument.Visible = bOne
        btnDelete.Visible = bSystem OrElse bOne
    End Sub

    Private Shared Function IsTrue(ByVal sValue As String) As Boolean
        Dim bValue As Boolean
        Return Boolean.TryParse(sValue, bValue) AndAlso bValue OrElse sValue = "1"
    End Function

    ''' <summary>
    ''' 1 for a port symbol that has a plugged form (an open one), 2 for a plugged one, 0 for one
    ''' with neither: the built-in shapes 00148CIRCLE ... and their plugged forms ending in 1, and
    ''' custom symbols named ..._OPEN / ..._PLUGGED.
    ''' </summary>
    Private Shared Function PlugKind(ByVal sSymbolName As String) As Integer
        Dim sName As String = sSymbolName.ToUpperInvariant()
        Dim aShapes As String() = {"00148CIRCLE", "00148D LINE", "00148ELIPSE", "00148RECTANGLE", "00148SQUARE"}
        If aShapes.Contains(sName) Then Return 1
        If aShapes.Any(Function(s) sName = s & "1") Then Return 2
        If sName.Contains("PLUGGED") Then Return 2
        If sName.Contains("OPEN") Then Return 1
        Return 0
    End Function

#End Region
#Region "Events"

    Private Sub ItemGrid_SelectedGridItemChanged(ByVal sender As Object, ByVal e As SelectedGridItemChangedEventArgs)
        RaiseEvent SelectedGridItemChanged(Me, e)
        If Not bProgrammatic AndAlso e.NewSelection IsNot Nothing Then RaiseEvent PropGridMouseClick(Me, e.NewSelection)
    End Sub

    ''' <summary>
    ''' The object of the row picked in the grid below the buttons (an accessory or a linked file: the
    ''' row itself or the one it belongs to), with the list it is in.
    ''' </summary>
    Private Function PickedLink(ByRef sSection As String) As Object
        Dim oRow As GridItem = If(tsLinks.Parent Is oSplit.Panel1, ItemGrid, LinksGrid).SelectedGridItem
        While oRow IsNot Nothing
            Dim oDescriptor As ObjectDescriptor = TryCast(oRow.PropertyDescriptor, ObjectDescriptor)
            If oDescriptor IsNot Nothing Then
                sSection = oDescriptor.Section
                Return oRow.Value
            End If
            oRow = oRow.Parent
        End While
        Return Nothing
    End Function

    Private Sub NewClick(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf oSelectedObject Is HyDSystem Then
            RaiseEvent SystemAccessoryNewFetchButtonClick(Me, e)
        Else
            RaiseEvent AccessoryNewButtonClick(Me, e)
        End If
    End Sub

    Private Sub SaveClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim sSection As String = String.Empty
        Dim oPicked As Object = PickedLink(sSection)
        If TypeOf oSelectedObject Is HyDSystem Then
            RaiseEvent SystemAccessorySaveButtonClick(Me, e, oPicked)
        Else
            RaiseEvent AccessorySaveButtonClick(Me, e, oPicked)
        End If
    End Sub

    Private Sub DeleteClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim sSection As String = String.Empty
        Dim oPicked As Object = PickedLink(sSection)
        If TypeOf oSelectedObject Is HyDSystem Then
            RaiseEvent SystemAccessoryDeleteButtonClick(Me, e, oPicked)
        ElseIf sSection = "Documents" Then
            RaiseEvent DocumentDeleteButtonClick(Me, e, oPicked)
        ElseIf sSection = "CAD Files" Then
            RaiseEvent CADFilesDeleteButtonClick(Me, e, oPicked)
        End If
    End Sub

#End Region

End Class
