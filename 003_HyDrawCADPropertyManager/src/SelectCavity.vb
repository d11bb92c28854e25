Imports VestLocalization

Public Class SelectCavity
    ''' <summary>
    ''' Created in Load and disposed in FormClosed, so it exists only while the dialog is open.
    ''' </summary>
    Private mvarComdata As HyDrawCAD_DataInterface.ComponentData
    Private mvarItemSelected As String
    ''' <summary>
    ''' Shared by every instance, so SetResourceManager must run before the first SelectCavity is
    ''' created, because the constructor localises captions through it.
    ''' </summary>
    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub
    Public ReadOnly Property SelectedItem() As String
        Get
            ' Stays Nothing unless the dialog was confirmed with OK.
            Return mvarItemSelected
        End Get
    End Property
    Private Sub SelectCavity_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        mvarComdata.Dispose()
        mvarComdata = Nothing
    End Sub
    Private Sub SelectCavity_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        mvarComdata = New HyDrawCAD_DataInterface.ComponentData

        ' Selecting the "AllCategories" entry inside this call raises SelectedIndexChanged, which
        ' fills the cavity list on first display.
        PopulateCategoryList()

    End Sub
    Private Sub populateCavityList()

        Dim sCategory As String
        Dim dtbLocal As DataTable

        lsbValues.Items.Clear()

        ' Compares against the same localised string added in PopulateCategoryList. The "all"
        ' entry maps to an empty category filter and disables the name box.
        If cmbCategory.SelectedItem <> resManager.GetString("AllCategories") Then
            sCategory = cmbCategory.Text
            txtCavityName.Enabled = True
        Else
            txtCavityName.Enabled = False
            sCategory = String.Empty
        End If

        ' The second argument is always empty here, so only the category narrows the result.
        dtbLocal = mvarComdata.GetCavities(sCategory, String.Empty)

        If Not dtbLocal Is Nothing Then
            If dtbLocal.Rows.Count > 0 Then

                For I As Integer = 0 To dtbLocal.Rows.Count - 1

                    lsbValues.Items.Add(dtbLocal.Rows(I).Item("CavityName").ToString)

                Next

            End If
            dtbLocal = Nothing
        End If

    End Sub
    Private Sub PopulateCategoryList()

        Try

            Dim dtbCategories As DataTable = mvarComdata.GetCavitiesDefinedBy()

            cmbCategory.Items.Clear()

            ' The combo is sorted, so this entry's position depends on how its localised text
            ' sorts among the category names.
            cmbCategory.Items.Add(resManager.GetString("AllCategories"))

            For I As Integer = 0 To dtbCategories.Rows.Count - 1
                cmbCategory.Items.Add(dtbCategories.Rows(I).Item("Category"))
            Next

            If cmbCategory.Items.Count > 0 Then
                cmbCategory.SelectedItem = resManager.GetString("AllCategories")
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, Me.Text, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub
    Private Sub cmbCategory_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCategory.SelectedIndexChanged
        populateCavityList()
    End Sub
    Private Sub butOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOK.Click

        ' Text of the simple combo, which holds the selected entry's name once OK has been enabled
        ' by a selection.
        mvarItemSelected = lsbValues.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub
    Private Sub txtCavityName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCavityName.TextChanged
        ' Trimmed, so a name of only spaces, e.g. "   ", keeps Add New disabled.
        If txtCavityName.Text.Trim <> String.Empty Then
            butAddNew.Enabled = True
        Else
            butAddNew.Enabled = False
        End If

    End Sub
    Private Sub lsbItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsbValues.SelectedIndexChanged
        ' OK is enabled only while a list entry is selected.
        If lsbValues.SelectedItem Is Nothing Then
            butOK.Enabled = False
        Else
            butOK.Enabled = True
        End If
    End Sub

End Class
