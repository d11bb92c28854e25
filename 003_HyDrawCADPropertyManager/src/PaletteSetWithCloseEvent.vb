Imports System
Imports Autodesk.AutoCAD.Windows
Imports Application = System.Windows.Forms.Application

''' <summary>
''' Palette set that raises PaletteSetClosed after it has been shown and then, on the first idle
''' pass, is found hidden or with its roll-up state changed. It watches its own StateChanged
''' event and the application Idle event to do this.
''' </summary>
Public Class PaletteSetWithCloseEvent
    Inherits PaletteSet

    ''' <summary>
    ''' Guards Init so the StateChanged handler is attached only once, since every constructor
    ''' calls Init and subclasses may call it again.
    ''' </summary>
    Private initialized As Boolean = False

    Public Event PaletteSetClosed As PaletteSetClosedEventHandler

    Public Sub New(ByVal showCommand As String)
        MyBase.New(showCommand)
        Init()
    End Sub

    Public Sub New(ByVal showCommand As String, ByVal oGuid As Guid)
        MyBase.New(showCommand, oGuid)
        Init()
    End Sub

    Public Sub New(ByVal name As String, ByVal showCommand As String, ByVal oGuid As Guid)
        MyBase.New(name, showCommand, oGuid)
        Init()
    End Sub

    Protected Sub Init()
        If Not Me.initialized Then
            Me.initialized = True
            AddHandler Me.StateChanged, AddressOf stateChangedHandler
        End If
    End Sub

    ''' <summary>
    ''' idleHandled is True while onIdle is subscribed to Application.Idle, so Show and Hide
    ''' transitions each add that handler at most once. wasRolledUp is the RolledUp
    ''' value captured at the moment of showing.
    ''' </summary>
    Private idleHandled As Boolean = False
    Private wasRolledUp As Boolean = False

    Private Sub stateChangedHandler(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.Windows.PaletteSetStateEventArgs)
        'If we haven't already hooked the Idle event then here is
        ' the point where we know the palette set has been created
        ' enough to listen for idle events, so let's listen...
        If Not Me.idleHandled And e.NewState = Autodesk.AutoCAD.Windows.StateEventIndex.Show Then
            Me.idleHandled = True
            ' This snapshot is compared with the current RolledUp value in onIdle to detect a
            ' roll-up change.
            Me.wasRolledUp = Me.RolledUp

            AddHandler Application.Idle, AddressOf onIdle
            'When we are in the show state hook the Idle event
        ElseIf Not Me.idleHandled And e.NewState = Autodesk.AutoCAD.Windows.StateEventIndex.Hide Then
            'When we become hidden we hook the Idle event so the hidden state is seen
            Me.idleHandled = True
            AddHandler Application.Idle, AddressOf onIdle
        End If
    End Sub
    'Here we can respond to the first Idle event while in the show
    ' state

    Private Sub onIdle(ByVal sender As Object, ByVal e As EventArgs)
        'We don't want to respond to any additional idle events
        RemoveHandler Application.Idle, AddressOf onIdle
        ' Cleared so the next Show transition subscribes again. In the test below, a hidden
        ' palette that neither was nor is rolled up gives (True Or False) Xor False = True and
        ' raises the event. A visible palette that was never rolled up gives False Xor False
        ' and raises nothing.
        Me.idleHandled = False

        'First we need to check that our state as displayed is
        ' stable because other events can interrupt the expansion/
        ' collapse of the palette set
        If (Not Me.Visible Or Me.wasRolledUp) Xor Me.RolledUp Then
            'Only when we are not in a state of flux do we want to
            ' raise our closed event
            OnPaletteSetClosed()
        End If
    End Sub

    'This is a standard virtual .NET event
    Protected Overridable Sub OnPaletteSetClosed()
        ' Raised with empty EventArgs, and handlers run synchronously inside the idle pass.
        RaiseEvent PaletteSetClosed(Me, System.EventArgs.Empty)
    End Sub

    Public Delegate Sub PaletteSetClosedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
End Class

''' <summary>
''' When the close event fires, this palette set marks itself as not displayed and removes the
''' PropManagerVisible flag from the active drawing's UserData.
''' </summary>
Public Class HyDrawPaletteSet
    Inherits PaletteSetWithCloseEvent

    ''' <summary>
    ''' Holds the text form of a Boolean. The Boolean comparisons convert to String on
    ''' assignment, so the constructor stores "True" and the close handler stores "False".
    ''' </summary>
    Private display As String

    Public Sub New(ByVal name As String, ByVal CommandName As String, ByVal CommandGuid As Guid)
        MyBase.New(name, CommandName, CommandGuid)
        display = 1 = 1
    End Sub

    ''' <summary>
    ''' Overrides without calling the base method, so PaletteSetClosed subscribers are not
    ''' notified for this class; only the steps below run.
    ''' </summary>
    Protected Overrides Sub OnPaletteSetClosed()
        Dim obDocument As Autodesk.AutoCAD.ApplicationServices.Document
        obDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' With no active drawing nothing changes, not even DisplayPalette.
        If obDocument Is Nothing Then Exit Sub

        DisplayPalette = 1 > 2
        ' DisplayPalette is already "False" at this point, but inside the block editor the
        ' PropManagerVisible key is left in place.
        If Autodesk.AutoCAD.Internal.AcAeUtilities.IsInBlockEditor Then Exit Sub
        If obDocument.UserData.ContainsKey("PropManagerVisible") Then obDocument.UserData.Remove("PropManagerVisible")
    End Sub

    Public Property DisplayPalette() As String
        Get
            Return display
        End Get
        Set(ByVal Value As String)
            display = Value
        End Set
    End Property
End Class
