' Stand-in of the AutoCAD host's .NET API, namespace Autodesk.AutoCAD.Windows: palette sets, shown as
' a WinForms form holding the controls added to them, with their state events. Plain behaviour that
' lets the plug-in's code run; it is not the host.

Namespace Autodesk.AutoCAD.Windows

    <Flags>
    Public Enum DockSides
        None = 0
        Right = &H2000
    End Enum

    Public Enum StateEventIndex
        Show = 0
        Hide = 1
    End Enum

    Public Class PaletteSetStateEventArgs
        Inherits EventArgs

        Public ReadOnly Property NewState As StateEventIndex

        Public Sub New(ByVal newState As StateEventIndex)
            Me.NewState = newState
        End Sub
    End Class

    Public Delegate Sub PaletteSetStateEventHandler(ByVal sender As Object, ByVal e As PaletteSetStateEventArgs)

    ''' <summary>A right-click menu item; Click runs its action.</summary>
    Public Class MenuItem
        Public Property Text As String
        Public ReadOnly Property MenuItems As New List(Of MenuItem)
        Public Event Click As EventHandler

        Public Sub New(ByVal value As String)
            Text = value
        End Sub

        ''' <summary>Clicks the item (the stand-in has no mouse: tests and scripts click it).</summary>
        Public Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A context menu extension: a titled group of items added to an object's right-click menu.</summary>
    Public Class ContextMenuExtension
        Public Property Title As String = ""
        Public ReadOnly Property MenuItems As New List(Of MenuItem)
        ''' <summary>The DXF name of the runtime class it is added for (set when added).</summary>
        Public Property RuntimeClassName As String = ""
    End Class

    ''' <summary>A palette of a palette set: a named page holding one control.</summary>
    Public Class Palette
        Public ReadOnly Property Name As String

        Friend Sub New(ByVal sName As String)
            Name = sName
        End Sub
    End Class

    ''' <summary>
    ''' A palette set: a WinForms form with one tab page per added control. Showing and hiding it raises
    ''' StateChanged (Show/Hide); closing the form hides it.
    ''' </summary>
    Public Class PaletteSet
        Inherits Window

        Private ReadOnly moForm As Form
        Private ReadOnly moTabs As New TabControl With {.Dock = DockStyle.Fill}
        Private meDock As DockSides = DockSides.None

        Public Event StateChanged As PaletteSetStateEventHandler

        Public Sub New(ByVal name As String)
            Me.New(name, Nothing, Guid.Empty)
        End Sub

        Public Sub New(ByVal name As String, ByVal toolId As Guid)
            Me.New(name, Nothing, toolId)
        End Sub

        Public Sub New(ByVal name As String, ByVal cmd As String, ByVal toolId As Guid)
            moForm = New Form With {.Text = name, .ShowInTaskbar = False, .FormBorderStyle = FormBorderStyle.SizableToolWindow, .Size = New Drawing.Size(300, 600)}
            moForm.Controls.Add(moTabs)
            mbVisible = False
            AddHandler moForm.FormClosing, Sub(s, e)
                                               If e.CloseReason = CloseReason.UserClosing Then
                                                   e.Cancel = True
                                                   Visible = False
                                               End If
                                           End Sub
        End Sub

        Public Property RolledUp As Boolean

        Public Property Dock As DockSides
            Get
                Return meDock
            End Get
            Set(ByVal value As DockSides)
                meDock = value
            End Set
        End Property

        Public Property Icon As Drawing.Icon
            Get
                Return moForm.Icon
            End Get
            Set(ByVal value As Drawing.Icon)
                moForm.Icon = value
            End Set
        End Property

        ''' <summary>Adds a control as a new palette (a tab page of the form).</summary>
        Public Function Add(ByVal name As String, ByVal control As Control) As Palette
            Dim oPage As New TabPage(name)
            control.Dock = DockStyle.Fill
            oPage.Controls.Add(control)
            moTabs.TabPages.Add(oPage)
            Return New Palette(name)
        End Function

        Friend Overrides Function GetVisible() As Boolean
            Return mbVisible
        End Function

        Friend Overrides Sub SetVisible(ByVal value As Boolean)
            If value = mbVisible Then Return
            mbVisible = value
            If value Then moForm.Show() Else moForm.Hide()
            mhHandle = If(value, moForm.Handle, mhHandle)
            RaiseEvent StateChanged(Me, New PaletteSetStateEventArgs(If(value, StateEventIndex.Show, StateEventIndex.Hide)))
        End Sub

    End Class

End Namespace

Namespace Autodesk.AutoCAD.Internal

    Public NotInheritable Class AcAeUtilities
        Private Sub New()
        End Sub

        ''' <summary>True while the block editor is open (the BLOCKEDITOR system variable).</summary>
        Public Shared Function IsInBlockEditor() As Boolean
            Return CInt(ApplicationServices.Core.Application.GetSystemVariable("BLOCKEDITOR")) <> 0
        End Function

        ''' <summary>Shows or hides the block authoring palettes (the stand-in has none).</summary>
        Public Shared Sub ShowAuthorPalette(ByVal show As Boolean)
        End Sub
    End Class

    Public NotInheritable Class Utils
        Private Sub New()
        End Sub

        ''' <summary>Floating windows are always enabled in the stand-in.</summary>
        Public Shared Sub EnableFloatingWindows(ByVal enable As Boolean)
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Customization

    ''' <summary>
    ''' A menu customization file: its base name and the partial menus loaded with it. The stand-in's
    ''' menu files are plain XML of its own: a PartialMenu root holding Tab elements (Id, Name,
    ''' Contextual="true" for a tab hidden until shown), each with Panel elements (Id, Name, Title)
    ''' in ribbon order, whose items are Button (Id, Text, Command), RowBreak and Row (a row panel
    ''' of such items); and a QuickAccessToolbar element with the Buttons of the quick access
    ''' toolbar. "\n" in a text is a line break.
    ''' </summary>
    Public Class CustomizationSection
        Private ReadOnly msFile As String

        Public Sub New(ByVal fileName As String, ByVal bReadOnly As Boolean)
            msFile = fileName
        End Sub

        Public ReadOnly Property CUIFileBaseName As String
            Get
                Return IO.Path.GetFileNameWithoutExtension(msFile)
            End Get
        End Property

        Public ReadOnly Property PartialCuiFiles As PartialCuiFileCollection
            Get
                Return New PartialCuiFileCollection(ApplicationServices.Application.PartialMenus)
            End Get
        End Property

        ''' <summary>Adds the file's tabs that the ribbon lacks, and its toolbar buttons, in file order.</summary>
        Friend Sub AddToRibbon(ByVal oRibbon As Autodesk.Windows.RibbonControl)
            Dim xRoot = Xml.Linq.XDocument.Load(msFile).Root
            For Each xTab In xRoot.Elements("Tab")
                If oRibbon.FindTab(Text(xTab, "Id")) IsNot Nothing Then Continue For
                Dim oTab As New Autodesk.Windows.RibbonTab With {.Id = Text(xTab, "Id"), .Name = Text(xTab, "Name"),
                    .IsVisible = Not String.Equals(Text(xTab, "Contextual"), "true", StringComparison.OrdinalIgnoreCase)}
                For Each xPanel In xTab.Elements("Panel")
                    Dim oSource As New Autodesk.Windows.RibbonPanelSource With {.Id = Text(xPanel, "Id"), .Name = Text(xPanel, "Name"), .Title = Text(xPanel, "Title")}
                    AddItems(xPanel, oSource.Items)
                    oTab.Panels.Add(New Autodesk.Windows.RibbonPanel With {.Source = oSource})
                Next
                oRibbon.Tabs.Add(oTab)
            Next
            Dim oQat = Autodesk.Windows.ComponentManager.QuickAccessToolBar.Items
            For Each xQat In xRoot.Elements("QuickAccessToolbar")
                Dim oItems As New Autodesk.Windows.RibbonItemCollection
                AddItems(xQat, oItems)
                For Each oItem In oItems.Where(Function(i) Not oQat.Any(Function(q) q.Id = i.Id))
                    oQat.Add(oItem)
                Next
            Next
        End Sub

        Private Shared Sub AddItems(ByVal xParent As Xml.Linq.XElement, ByVal oItems As Autodesk.Windows.RibbonItemCollection)
            For Each x In xParent.Elements()
                Select Case x.Name.LocalName
                    Case "Button"
                        oItems.Add(New Autodesk.Windows.RibbonButton With {.Id = Text(x, "Id"), .Name = Text(x, "Text"), .Text = Text(x, "Text"), .CommandParameter = Text(x, "Command")})
                    Case "RowBreak"
                        oItems.Add(New Autodesk.Windows.RibbonRowBreak)
                    Case "Row"
                        Dim oRow As New Autodesk.Windows.RibbonRowPanel With {.Id = Text(x, "Id")}
                        AddItems(x, oRow.Items)
                        oItems.Add(oRow)
                End Select
            Next
        End Sub

        Private Shared Function Text(ByVal x As Xml.Linq.XElement, ByVal sName As String) As String
            Return If(CStr(x.Attribute(sName)), "").Replace("\n", Environment.NewLine)
        End Function
    End Class

    Public Class PartialCuiFileCollection
        Private ReadOnly moFiles As List(Of String)

        Friend Sub New(ByVal oFiles As IEnumerable(Of String))
            moFiles = oFiles.ToList()
        End Sub

        ''' <summary>True when a loaded partial menu has this path (or this file name).</summary>
        Public Function Contains(ByVal fileName As String) As Boolean
            Return moFiles.Any(Function(f) String.Equals(f, fileName, StringComparison.OrdinalIgnoreCase) OrElse
                                   String.Equals(IO.Path.GetFileName(f), IO.Path.GetFileName(fileName), StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

End Namespace
