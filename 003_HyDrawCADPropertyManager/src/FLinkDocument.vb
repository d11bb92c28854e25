Imports VestLocalization
Imports HyDrawCAD2022_Utility

Public Class FLinkDocument

    ''' <summary>
    ''' Created in the Load handler and disposed in FormClosed, so it is valid only while the form
    ''' is open.
    ''' </summary>
    Private CompDataObject As HyDrawCAD_DataInterface.ComponentData
    Private strFileName As String

    ''' <summary>
    ''' Shared by every instance, so SetResourceManager must run before the first FLinkDocument is
    ''' constructed, because the constructor already reads translations from it.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        Me.Text = resManager.GetString("SelectDocuments")
    End Sub

    ''' <summary>
    ''' Stays Nothing unless OK was clicked with a row selected, so callers should check
    ''' DialogResult before reading it.
    ''' </summary>
    Public ReadOnly Property SelectedFileName() As String
        Get
            Return strFileName
        End Get
    End Property

    Private Sub FLinkDocument_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Not CompDataObject Is Nothing Then
            CompDataObject.Dispose()
            CompDataObject = Nothing
        End If
    End Sub

    Private Sub FManageDocs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim docDesc As DataTable

        'Translate form
        Me.Text = resManager.GetString("SelectDocuments")

        ' Dialog-lifetime data object; every later query goes through this same instance.
        CompDataObject = New HyDrawCAD_DataInterface.ComponentData

        docDesc = CompDataObject.GetDocumentDescriptions
        ' Entry 0 is always the all-categories item, so the list is never empty and the Count
        ' check below always passes.
        Me.cmbSearchCategory.Items.Add(resManager.GetString("AllCategories"))

        For i As Integer = 0 To docDesc.Rows.Count - 1
            ' Only the first column of each description row becomes a category name.
            Me.cmbSearchCategory.Items.Add(docDesc.Rows(i).Item(0))
        Next

        If Me.cmbSearchCategory.Items.Count > 0 Then
            ' Setting the index raises SelectedIndexChanged, which calls populateDocsList, so the
            ' grid is already filled when loading ends.
            Me.cmbSearchCategory.SelectedIndex = 0
        End If

        ' Clears the row the grid selects by itself, so OK reports an error until the user picks a
        ' document.
        If DGVSearchResults.SelectedRows.Count > 0 Then
            DGVSearchResults.SelectedRows.Item(0).Selected = False
        End If

    End Sub

    Private Sub populateCategories()
        Dim docDesc As DataTable
        Dim selectedCategory As String

        docDesc = CompDataObject.GetDocumentDescriptions
        ' Remembers the current text so the choice survives the rebuild; if that text is no longer
        ' in the list, the empty Catch ignores it.
        selectedCategory = cmbSearchCategory.Text

        Me.cmbSearchCategory.Items.Clear()
        Me.cmbSearchCategory.Items.Add(resManager.GetString("AllCategories"))

        For i As Integer = 0 To docDesc.Rows.Count - 1
            Me.cmbSearchCategory.Items.Add(docDesc.Rows(i).Item(0))
        Next

        If selectedCategory <> String.Empty Then
            Try
                cmbSearchCategory.Text = selectedCategory
            Catch ex As Exception

            End Try

        End If

    End Sub

#Region "Document browsing"
    Private Sub populateDocsList()
        Dim dtQueryDocs As DataTable
        Dim bindDGVDocSrc As BindingSource

        DGVSearchResults.DataSource = Nothing
        ' Index 0 is the all-categories item, which is sent as an empty category.
        If cmbSearchCategory.SelectedIndex = 0 Then
            dtQueryDocs = CompDataObject.GetDocuments(String.Empty, txtSearchFileName.Text)
        Else
            dtQueryDocs = CompDataObject.GetDocuments(cmbSearchCategory.Text, txtSearchFileName.Text)
        End If

        If Not dtQueryDocs Is Nothing Then
            If dtQueryDocs.Rows.Count > 0 Then
                ' Dropped before binding so the grid does not show this column.
                dtQueryDocs.Columns.Remove("isWebFolder")
                bindDGVDocSrc = New BindingSource(dtQueryDocs, Nothing)
                Me.DGVSearchResults.DataSource = bindDGVDocSrc

                ' Starts at 1 because column 0 is hidden below; each header comes from the
                ' resource key built as column name plus "ColDoc".
                For i As Integer = 1 To Me.DGVSearchResults.ColumnCount - 1
                    Me.DGVSearchResults.Columns(i).HeaderText = resManager.GetString(Me.DGVSearchResults.Columns(i).Name & "ColDoc")
                    Me.DGVSearchResults.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                Next

                ' Moves column 3 to the last display slot; for example, with 5 columns it is shown
                ' at position 4. This needs at least four columns.
                Me.DGVSearchResults.Columns(3).DisplayIndex = Me.DGVSearchResults.ColumnCount - 1
                Me.DGVSearchResults.Columns(0).Visible = False

                lblResultStatus.Visible = False
            Else
                ' An empty result shows the message label; a Nothing result leaves the grid
                ' cleared and the label as it was.
                lblResultStatus.Visible = True

            End If

            dtQueryDocs = Nothing
        End If
        Me.DGVSearchResults.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
    End Sub

    Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        Me.Close()
        Exit Sub
    End Sub

    Private Sub ScanFolderForSubFolder(ByRef Folder As IO.DirectoryInfo, ByVal Node As TreeNode)
        Dim SubFolders As IO.DirectoryInfo()
        Dim ChildNode As TreeNode
        ' Recurses depth-first through every subfolder; each child node is keyed by its full path
        ' and shows its short name.
        SubFolders = Folder.GetDirectories

        Node.ImageIndex = 0
        If SubFolders.Length > 0 Then

            For Each SubFolder As IO.DirectoryInfo In SubFolders
                ' Lets the form keep handling messages during a long scan.
                Application.DoEvents()
                ChildNode = Node.Nodes.Add(SubFolder.FullName, SubFolder.Name)
                ScanFolderForSubFolder(SubFolder, ChildNode)
            Next

        End If

        SubFolders = Nothing
    End Sub

    Private Sub cmbSearchCategory_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSearchCategory.SelectedIndexChanged
        populateDocsList()
    End Sub

#End Region

    Private Sub txtSearchFileName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearchFileName.TextChanged
        ' Each keystroke runs a new query with the current category.
        populateDocsList()
    End Sub

    Private Sub ButOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOK.Click

        If Me.DGVSearchResults.SelectedRows.Count = 0 Then
            MsgBox(resManager.GetString("SelectDocument_Msg"), vbOKOnly, Me.Text)
            Exit Sub
        End If

        ' Reads the "FileName" column of the single selected row; MultiSelect is off, so item 0 is
        ' the only choice.
        strFileName = CStr(Me.DGVSearchResults.SelectedRows.Item(0).Cells("FileName").Value)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub FLinkDocument_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Runs after the form is visible, so it repositions the final window on screen.
        CUtility.GetFormLocationAsPerScreen(Me)

    End Sub
End Class
