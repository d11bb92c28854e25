' Stand-in of the host's ribbon API (namespace Autodesk.Windows, the AdWindows library): the ribbon
' as plain objects (control, tabs, panels, buttons, combos with their command handlers). Nothing is
' drawn. Members typed with WPF types keep those types in their signatures, but hold their values as
' plain objects so the classes load where WPF is absent. It is not the host.

Imports System.Collections.ObjectModel

Namespace Autodesk.Windows

    Public Enum RibbonItemSize
        Standard = 0
        Large = 1
    End Enum

    <Flags>
    Public Enum RibbonItemResizeStyles
        NoResize = 0
        HideText = 1
    End Enum

    Public Enum RibbonSeparatorStyle
        Line = 0
    End Enum

    Public Enum RibbonListButtonStyle
        List = 1
    End Enum

    Public Class RibbonItemEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonPropertyChangedEventArgs
        Inherits EventArgs

        Public ReadOnly Property NewValue As Object

        Public Sub New(ByVal newValue As Object)
            Me.NewValue = newValue
        End Sub
    End Class

    Public Class RibbonToolTip
        Public Property Title As String = ""
        Public Property Content As Object
        Public Property IsHelpEnabled As Boolean = True
    End Class

    ''' <summary>An item of the ribbon: text, id, tool tip and looks.</summary>
    Public Class RibbonItem
        Private moImage, moLargeImage As Object

        Public Property Id As String = ""
        Public Property Name As String = ""
        Public Property Text As String = ""
        Public Property ToolTip As Object
        Public Property ShowText As Boolean = True
        Public Property ShowImage As Boolean = True
        Public Property Size As RibbonItemSize = RibbonItemSize.Standard
        Public Property KeyTip As String = ""
        Public Property ResizeStyle As RibbonItemResizeStyles
        Public Property IsEnabled As Boolean = True
        Public Property IsVisible As Boolean = True
        Public Property MinWidth As Double
        Public Property Tag As Object
        Public Property GroupName As String = ""

        Public Property Image As System.Windows.Media.ImageSource
            Get
                Return CType(moImage, System.Windows.Media.ImageSource)
            End Get
            Set(ByVal value As System.Windows.Media.ImageSource)
                moImage = value
            End Set
        End Property

        Public Property LargeImage As System.Windows.Media.ImageSource
            Get
                Return CType(moLargeImage, System.Windows.Media.ImageSource)
            End Get
            Set(ByVal value As System.Windows.Media.ImageSource)
                moLargeImage = value
            End Set
        End Property
    End Class

    Public Class RibbonItemCollection
        Inherits Collection(Of RibbonItem)
    End Class

    ''' <summary>An item whose command handler the plug-in sets.</summary>
    Public Class RibbonCommandItem
        Inherits RibbonItem

        Public Property CommandHandler As System.Windows.Input.ICommand
        Public Property CommandParameter As Object
    End Class

    Public Class RibbonButton
        Inherits RibbonCommandItem

        Private miOrientation As Integer

        Public Property IsChecked As Boolean

        Public Property Orientation As System.Windows.Controls.Orientation
            Get
                Return CType(miOrientation, System.Windows.Controls.Orientation)
            End Get
            Set(ByVal value As System.Windows.Controls.Orientation)
                miOrientation = CInt(value)
            End Set
        End Property
    End Class

    Public Class RibbonListButton
        Inherits RibbonButton

        Public Property ListButtonStyle As RibbonListButtonStyle
        Public ReadOnly Property Items As New RibbonItemCollection
    End Class

    Public Class RibbonMenuButton
        Inherits RibbonListButton
    End Class

    Public Class RibbonMenuItem
        Inherits RibbonButton
    End Class

    Public Class RibbonLabel
        Inherits RibbonItem
    End Class

    Public Class RibbonSeparator
        Inherits RibbonItem

        Public Property SeparatorStyle As RibbonSeparatorStyle
    End Class

    Public Class RibbonRowBreak
        Inherits RibbonItem
    End Class

    Public Class RibbonRowPanel
        Inherits RibbonItem

        Public ReadOnly Property Items As New RibbonItemCollection
    End Class

    ''' <summary>A list of items with a current one; changing it raises CurrentChanged.</summary>
    Public Class RibbonList
        Inherits RibbonItem

        Private moCurrent As Object

        Public ReadOnly Property Items As New ObservableCollection(Of Object)

        Public Event CurrentChanged As EventHandler(Of RibbonPropertyChangedEventArgs)

        Public Property Current As Object
            Get
                Return moCurrent
            End Get
            Set(ByVal value As Object)
                If value Is moCurrent Then Return
                moCurrent = value
                RaiseEvent CurrentChanged(Me, New RibbonPropertyChangedEventArgs(value))
            End Set
        End Property
    End Class

    Public Class RibbonCombo
        Inherits RibbonList
    End Class

    Public Class RibbonPanelSource
        Public Property Id As String = ""
        Public Property Name As String = ""
        Public Property Title As String = ""
        Public Property DialogLauncher As RibbonCommandItem
        Public ReadOnly Property Items As New RibbonItemCollection
    End Class

    Public Class RibbonPanel
        Public Property Source As RibbonPanelSource
    End Class

    Public Class RibbonPanelCollection
        Inherits Collection(Of RibbonPanel)
    End Class

    Public Class RibbonTab
        Friend moControl As RibbonControl

        Public Property Id As String = ""
        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property IsVisible As Boolean = True
        Public ReadOnly Property Panels As New RibbonPanelCollection

        ''' <summary>The ribbon the tab is in (Nothing until added).</summary>
        Public ReadOnly Property RibbonControl As RibbonControl
            Get
                Return moControl
            End Get
        End Property

        Public Property IsActive As Boolean
            Get
                Return moControl IsNot Nothing AndAlso moControl.ActiveTab Is Me
            End Get
            Set(ByVal value As Boolean)
                If moControl Is Nothing Then Return
                If value Then
                    moControl.ActiveTab = Me
                ElseIf moControl.ActiveTab Is Me Then
                    moControl.ActiveTab = moControl.Tabs.FirstOrDefault(Function(t) t IsNot Me AndAlso t.IsVisible)
                End If
            End Set
        End Property
    End Class

    ''' <summary>The tabs of a ribbon; a tab added knows its ribbon.</summary>
    Public Class RibbonTabCollection
        Inherits Collection(Of RibbonTab)

        Private ReadOnly moControl As RibbonControl

        Friend Sub New(ByVal oControl As RibbonControl)
            moControl = oControl
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As RibbonTab)
            item.moControl = moControl
            MyBase.InsertItem(index, item)
            moControl.RaiseLayoutUpdated()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Dim oTab = Me(index)
            If moControl.ActiveTab Is oTab Then moControl.ActiveTab = Nothing
            oTab.moControl = Nothing
            MyBase.RemoveItem(index)
            moControl.RaiseLayoutUpdated()
        End Sub
    End Class

    ''' <summary>The ribbon: its tabs and the active one. LayoutUpdated is raised when tabs change.</summary>
    Public Class RibbonControl
        Private moActive As RibbonTab

        Public ReadOnly Property Tabs As RibbonTabCollection

        Public Event LayoutUpdated As EventHandler

        ''' <summary>
        ''' Raised when the pointer enters the ribbon (never, as nothing is drawn). The host's event
        ''' carries WPF's MouseEventArgs; here it is a plain EventHandler, so that a plug-in attaching a
        ''' handler of WPF's signature (a relaxed delegate) loads where WPF is absent.
        ''' </summary>
        Public Event MouseEnter As EventHandler

        Public Sub New()
            Tabs = New RibbonTabCollection(Me)
        End Sub

        Friend Sub RaiseLayoutUpdated()
            RaiseEvent LayoutUpdated(Me, EventArgs.Empty)
        End Sub

        Public Property ActiveTab As RibbonTab
            Get
                Return moActive
            End Get
            Set(ByVal value As RibbonTab)
                moActive = value
            End Set
        End Property

        Public Function FindTab(ByVal id As String) As RibbonTab
            Return Tabs.FirstOrDefault(Function(t) String.Equals(t.Id, id, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub ShowContextualTab(ByVal tab As RibbonTab, ByVal bActivate As Boolean, ByVal bAllowPanelsToMerge As Boolean)
            tab.IsVisible = True
            If Not Tabs.Contains(tab) Then Tabs.Add(tab)
            If bActivate Then ActiveTab = tab
        End Sub

        Public Sub HideContextualTab(ByVal tab As RibbonTab)
            tab.IsVisible = False
            If ActiveTab Is tab Then ActiveTab = Tabs.FirstOrDefault(Function(t) t.IsVisible)
        End Sub
    End Class

    ''' <summary>The host's UI components: the ribbon (made when the host's window is up) and the quick access toolbar.</summary>
    Public NotInheritable Class ComponentManager
        Private Sub New()
        End Sub

        Private Shared moRibbon As RibbonControl
        Private Shared ReadOnly moQat As New ToolBars.QuickAccessToolBarSource

        Public Shared ReadOnly Property Ribbon As RibbonControl
            Get
                Return moRibbon
            End Get
        End Property

        Public Shared ReadOnly Property QuickAccessToolBar As ToolBars.QuickAccessToolBarSource
            Get
                Return moQat
            End Get
        End Property

        Public Shared Event ItemInitialized As EventHandler(Of RibbonItemEventArgs)

        ''' <summary>Makes the ribbon with the partial menus' tabs (called by the start program once its message loop runs).</summary>
        Friend Shared Sub CreateRibbon()
            If moRibbon IsNot Nothing Then Return
            moRibbon = New RibbonControl
            For Each sMenu In AutoCAD.ApplicationServices.Application.PartialMenus
                Call New AutoCAD.Customization.CustomizationSection(sMenu, True).AddToRibbon(moRibbon)
            Next
            RaiseEvent ItemInitialized(moRibbon, New RibbonItemEventArgs())
        End Sub
    End Class

End Namespace

Namespace Autodesk.Windows.ToolBars

    Public Class QuickAccessToolBarSource
        Public ReadOnly Property Items As New RibbonItemCollection
    End Class

End Namespace

Namespace Autodesk.Private.Windows
    ' Imported by the plug-ins; the stand-in holds nothing here.
    Friend Module NamespaceHolder
    End Module
End Namespace
