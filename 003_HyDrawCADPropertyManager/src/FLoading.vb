Public Class FLoading

    ''' <summary>
    ''' Localization runs after InitializeComponent because it needs the controls and caption to
    ''' exist first.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Dim rManager As New VestLocalization.ResManager
        rManager.UpdateFromResourceFile(Me.Controls, Text)
        rManager = Nothing
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' &H200 is the Win32 CS_NOCLOSE class style, which disables the window's close button.
            cp.ClassStyle = cp.ClassStyle Or &H200
            Return cp
        End Get
    End Property

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Repositions the form once it is visible, then repaints it immediately.
        Call HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
        Call Me.Refresh()
    End Sub
End Class
