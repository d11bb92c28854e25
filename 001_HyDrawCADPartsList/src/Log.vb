Public Class Log
    ''' <summary>
    ''' Copied into the text box only when a Log form loads, so text set later appears only in a
    ''' form loaded afterwards.
    ''' </summary>
    Public Shared LogText As String = ""

    Private Sub Log_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.RTBLog.Text = LogText
    End Sub

    Private Sub Log_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
