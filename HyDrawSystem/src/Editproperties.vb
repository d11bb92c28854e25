Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' One captioned grid of the model with its buttons (fetch, delete): shows a property collection
''' (e.g. an accessory's model data, editable) or a list of linked files (a row each). The delete
''' button raises DeleteButtonClick with the object of the row picked, the fetch button
''' FetchButtonClick; propgrid is the grid itself.
''' </summary>
Public Class Editproperties
    Inherits UserControl

    Public Event DeleteButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object)
    Public Event FetchButtonClick(ByVal sender As Object, ByVal e As EventArgs)

    Public ReadOnly propgrid As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False, .HelpVisible = False}
    Private ReadOnly tsButtons As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden, .Dock = DockStyle.Top}
    Private ReadOnly lblCaption As New ToolStripLabel()
    Private ReadOnly btnFetch As New ToolStripButton("Fetch") With {.Alignment = ToolStripItemAlignment.Right}
    Private ReadOnly btnDelete As New ToolStripButton("Delete") With {.Alignment = ToolStripItemAlignment.Right}
    Private oSelectedObject As Object
    Private aSelectedObjects As Object() = New Object(-1) {}

    Public Sub New()
        tsButtons.Items.AddRange(New ToolStripItem() {lblCaption, btnDelete, btnFetch})
        Controls.Add(propgrid)
        Controls.Add(tsButtons)
        AddHandler btnFetch.Click, Sub(s, e) RaiseEvent FetchButtonClick(Me, e)
        AddHandler btnDelete.Click, AddressOf DeleteClick
    End Sub

    Public Property Caption As String
        Get
            Return lblCaption.Text
        End Get
        Set(ByVal value As String)
            lblCaption.Text = value
        End Set
    End Property

    Public Property CaptionFontBold As Boolean
        Get
            Return lblCaption.Font.Bold
        End Get
        Set(ByVal value As Boolean)
            lblCaption.Font = New Font(lblCaption.Font, If(value, FontStyle.Bold, FontStyle.Regular))
        End Set
    End Property

    Public Property FetchButtonVisible As Boolean
        Get
            Return btnFetch.Available
        End Get
        Set(ByVal value As Boolean)
            btnFetch.Available = value
        End Set
    End Property

    Public Property FetchButtonEnabled As Boolean
        Get
            Return btnFetch.Enabled
        End Get
        Set(ByVal value As Boolean)
            btnFetch.Enabled = value
        End Set
    End Property

    Public Property DeleteButtonVisible As Boolean
        Get
            Return btnDelete.Available
        End Get
        Set(ByVal value As Boolean)
            btnDelete.Available = value
        End Set
    End Property

    Public Property DeleteButtonEnabled As Boolean
        Get
            Return btnDelete.Enabled
        End Get
        Set(ByVal value As Boolean)
            btnDelete.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Buttons this section does not offer (its forms keep them hidden).
    ''' </summary>
    Public Property NewButtonVisible As Boolean
    Public Property SaveButtonVisible As Boolean
    Public Property NoteButtonVisible As Boolean
    Public Property IncludeinPartListVisible As Boolean
    Public Property ExpandCollapseButtonVisible As Boolean
    Public Property PropertyVisible As Boolean

    ''' <summary>
    ''' The width of the name column when something is shown.
    ''' </summary>
    Public Property InitialColumnWidth As Integer = 100

    <Browsable(False)>
    Public Property SelectedObject As Object
        Get
            Return oSelectedObject
        End Get
        Set(ByVal value As Object)
            oSelectedObject = value
            If TypeOf value Is Properties Then
                propgrid.SelectedObject = New PropertiesView(value)
            ElseIf TypeOf value Is LinkedDocuments Then
                propgrid.SelectedObject = New DocumentsView(value)
            Else
                propgrid.SelectedObject = value
            End If
            If value IsNot Nothing Then SetPropertyGridColumnWidth(InitialColumnWidth)
        End Set
    End Property

    <Browsable(False)>
    Public Property SelectedObjects As Object()
        Get
            Return aSelectedObjects
        End Get
        Set(ByVal value As Object())
            aSelectedObjects = If(value, New Object(-1) {})
        End Set
    End Property

    Public Sub SetPropertyGridColumnWidth(ByVal iWidth As Integer)
        HyDrawPropertyGrid.SetLabelWidth(propgrid, iWidth)
    End Sub

    ''' <summary>
    ''' The object of the row picked: the linked file of that row (or of the row it belongs to).
    ''' </summary>
    Private Sub DeleteClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim oRow As GridItem = propgrid.SelectedGridItem
        While oRow IsNot Nothing AndAlso Not TypeOf oRow.PropertyDescriptor Is ObjectDescriptor
            oRow = oRow.Parent
        End While
        RaiseEvent DeleteButtonClick(Me, e, oRow?.Value)
    End Sub

End Class
