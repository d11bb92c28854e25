Imports System.Windows.Forms
Imports VestLocalization

Public Class SelectProperty
    ''' <summary>
    ''' Shared by every instance of the dialog, so one call to SetResourceManager serves all later
    ''' dialogs.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
  
    ''' <summary>
    ''' Builds and shows a separate dialog, so the instance it is called on is never displayed; with
    ''' items {"Width","Height"}, picking Height and pressing OK returns 1.
    ''' </summary>
    Public Function SelectPropert(ByVal Properties() As String) As Integer
        Using Selectform As New SelectProperty
            Selectform.ListBox1.Items.AddRange(Properties)

            If Selectform.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Return Selectform.ListBox1.SelectedIndex
            End If
        End Using

        ' Cancel, Esc or closing the window all end here.
        Return -1
    End Function

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBox1.SelectedIndexChanged
        ' OK is enabled only after a non-empty item is picked and is never disabled again, so an
        ' OK result always has a valid index.
        If Me.ListBox1.Text <> String.Empty Then
            Me.OK_Button.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' SetResourceManager must run before any instance is built, because localization uses the
    ''' shared resManager.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Private Sub SelectProperty_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        'Modified for screen setlocation
        HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub


    Private Sub SelectProperty_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

    End Sub
End Class
