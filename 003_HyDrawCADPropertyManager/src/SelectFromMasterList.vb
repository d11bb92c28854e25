Imports System.Windows.Forms
Imports HyDrawCAD_DataInterface
Imports RenneRo
Public Class SelectFromMasterList

#Region "Private Variables"

    ''' <summary>
    ''' Created in Load and disposed in FormClosed, so each showing of the form owns one
    ''' ComponentData instance.
    ''' </summary>
    Private mvarComdata As ComponentData
    Private mvarUpdatingList As Boolean = False
    Private mvarPropertyInternalName As String
    Private mvarPropertyName As String
    Private mvarItemSelected As String
    ''' <summary>
    ''' Shared by every instance, so SetResourceManager must be called before the first constructor
    ''' call, because the constructor calls UpdateFromResourceFile on it.
    ''' </summary>
    Private Shared resManager As ResManager

#End Region

#Region "Public methods"

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Holds the list text captured when OK is clicked, while Cancel or closing the window leaves
    ''' it Nothing.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As String
        Get
            Return mvarItemSelected
        End Get
    End Property

#End Region

#Region "Controls events"

    Private Sub SelectFromMasterList_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If mvarComdata Is Nothing = False Then
            mvarComdata.Dispose()
            mvarComdata = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Load runs after the constructor, so the caption built here replaces the one
    ''' UpdateFromResourceFile set; for example a resource string "Select" and a display name
    ''' "Manufacturer" give two leading spaces followed by "Select Manufacturer".
    ''' </summary>
    Private Sub ManageCavities_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        mvarComdata = New ComponentData

        mvarPropertyName = mvarComdata.GetPropertyDisplayname(mvarPropertyInternalName)

        Me.Text = "  " + resManager.GetString("Select") + " " + mvarPropertyName

        Call PopulateCategoryList()

    End Sub

#End Region

#Region "Private methods for controls events"

    ''' <summary>
    ''' Fills the list from the first column of each returned row, in row order; a Nothing table
    ''' leaves the list empty, so OK stays disabled.
    ''' </summary>
    Private Sub PopulateCategoryList()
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

    Public Sub New(ByVal PropertyInternalName As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarPropertyInternalName = PropertyInternalName

        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub

#End Region

    ''' <summary>
    ''' OK starts disabled in the designer and is enabled only while a list item is selected, so it
    ''' cannot be clicked without a selection.
    ''' </summary>
    Private Sub lsbProperties_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsbValues.SelectedIndexChanged
        If lsbValues.SelectedItem Is Nothing Then
            butOK.Enabled = False
        Else
            butOK.Enabled = True
        End If
    End Sub

    Private Sub butOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOK.Click
        mvarItemSelected = lsbValues.Text
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub butCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Trim makes whitespace-only text such as "   " count as empty, which keeps Add New disabled.
    ''' </summary>
    Private Sub txtPropertyName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPropertyName.TextChanged

        If txtPropertyName.Text.Trim <> String.Empty Then
            butAddNew.Enabled = True
        Else
            butAddNew.Enabled = False
        End If

    End Sub
End Class
