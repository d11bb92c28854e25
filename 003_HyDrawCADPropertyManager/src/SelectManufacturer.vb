Imports System.Windows.Forms
Imports HyDrawCAD_DataInterface
Imports RenneRo

Public Class SelectManufacturer

#Region "Private Variables"

    ''' <summary>
    ''' The fixed internal property name passed to GetModelPropertyValues, so this form always lists
    ''' the values of that one property from the model.
    ''' </summary>
    Private mvarPropertyInternalName As String = "Manufacturer"
    Private mvarComdata As ComponentData
    Private mvarItemSelected As String
    ''' <summary>
    ''' Shared across instances and used by the constructor, so SetResourceManager must be called
    ''' before any SelectManufacturer is created.
    ''' </summary>
    Private Shared resManager As ResManager

#End Region

#Region "Public methods"

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

#End Region

#Region "Public properties"

    Public ReadOnly Property SelectedItem() As String
        Get
            Return mvarItemSelected
        End Get
    End Property

#End Region

#Region "Controls events"
    ''' <summary>
    ''' Releases the ComponentData created in Load.
    ''' </summary>
    Private Sub SelectCavity_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        mvarComdata.Dispose()
        mvarComdata = Nothing
    End Sub

    ''' <summary>
    ''' Creates the ComponentData that FormClosed disposes; unlike SelectFromMasterList, this form
    ''' does not rebuild its caption here.
    ''' </summary>
    Private Sub SelectManufacturer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mvarComdata = New ComponentData
        populateManufacturer()
    End Sub

#End Region

#Region "Private methods for controls events"
    ''' <summary>
    ''' Here lsbValues is a sorted combo box, so values appear alphabetically whatever the row
    ''' order; only the first column of each row is added.
    ''' </summary>
    Private Sub populateManufacturer()
        lsbValues.Items.Clear()

        Dim oDatatable As DataTable

        oDatatable = mvarComdata.GetModelPropertyValues(mvarPropertyInternalName)

        lsbValues.Items.Clear()
        If oDatatable Is Nothing = False Then

            For i As Integer = 0 To oDatatable.Rows.Count - 1
                lsbValues.Items.Add(oDatatable.Rows(i).Item(0))
            Next

        End If

    End Sub

#End Region


#Region "Constructors"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)


    End Sub

#End Region

    Private Sub butAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAddNew.Click
    End Sub

    ''' <summary>
    ''' In a simple-style combo box, Text is the edit box content, so the returned value is whatever
    ''' that box shows when OK is clicked.
    ''' </summary>
    Private Sub butOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOK.Click
        mvarItemSelected = lsbValues.Text
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Whitespace-only names keep Add New disabled.
    ''' </summary>
    Private Sub txtCavityName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPropertyName.TextChanged
        If txtPropertyName.Text.Trim <> String.Empty Then
            butAddNew.Enabled = True
        Else
            butAddNew.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' OK can be clicked only while the combo box has a selected item.
    ''' </summary>
    Private Sub lsbItems_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsbValues.SelectedIndexChanged
        If lsbValues.SelectedItem Is Nothing Then
            butOK.Enabled = False
        Else
            butOK.Enabled = True
        End If
    End Sub

End Class
