Public Class MapComponentType
    Public Sub New(ByVal SymbolCompType As String, ByVal FPTCompType As DataTable)

        ' This call is required by the designer.
        InitializeComponent()
        TxtCompType.Text = SymbolCompType
        For i = 0 To FPTCompType.Rows.Count - 1
            ' Lists the value in column index 1, the second column, of each row, in row order.
            CombCompType.Items.Add(FPTCompType.Rows(i).Item(1))
        Next
        ' Preselects the first entry so Map always has a choice; an empty table leaves the list
        ' with nothing selected.
        If CombCompType.Items.Count > 0 Then
            CombCompType.SelectedIndex = 0
        End If

    End Sub

    Private Sub BtnMap_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnMap.Click
        ' On a modal dialog, setting DialogResult closes the form and makes ShowDialog return OK.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ' Closing without setting DialogResult makes ShowDialog return Cancel.
        Me.Close()
    End Sub

    Private Sub MapComponentType_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
