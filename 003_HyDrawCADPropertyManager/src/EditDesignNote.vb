Imports VestLocalization

Public Class EditDesignNote
    ''' <summary>
    ''' Shared across all instances, so SetResourceManager must run before the first EditDesignNote
    ''' is constructed, because the constructor calls this field directly.
    ''' </summary>
    Private Shared resManager As ResManager
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Setting DialogResult before Close is what makes ShowDialog in EditNote return OK, so the
        ' edited text is copied back.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds and shows a separate modal instance rather than this one; DesignNote is overwritten
    ''' only when OK is pressed, while Cancel, Escape or closing the window leave it unchanged and
    ''' return False.
    ''' </summary>
    Public Function EditNote(ByRef DesignNote As String) As Boolean

        Dim _frmEditNote As EditDesignNote = New EditDesignNote()
        _frmEditNote.TextBox1.Text = DesignNote

        If _frmEditNote.ShowDialog() = Windows.Forms.DialogResult.OK Then
            DesignNote = _frmEditNote.TextBox1.Text
            EditNote = True
        Else
            EditNote = False
        End If
        _frmEditNote.Dispose()

    End Function

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub

    Private Sub EditDesignNote_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Runs once after the dialog first appears, handing the form to the shared utility to
        ' place it.
        HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
