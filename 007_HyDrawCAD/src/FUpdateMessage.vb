Imports VestLocalization

''' <summary>
''' Tells that the drawing was made with an earlier version of the program (its connection lines
''' have no Version) and that the command HyDrawUpdateDrawing brings it up to date.
''' </summary>
Public Class FUpdateMessage
    Inherits Form

    Friend WithEvents lblMessage As Label
    Friend WithEvents btnOK As Button

    Public Sub New()
        Dim oRes As New ResManager
        Text = oRes.GetString("UpdateDrawing")
        If Text = "" Then Text = "Update Drawing"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(420, 120)
        lblMessage = New Label With {.Name = "lblMessage", .Location = New Point(12, 12), .Size = New Size(396, 60),
            .Text = "This drawing was made with an earlier version of HyDraw CAD. Run the command HyDrawUpdateDrawing to update its connections."}
        btnOK = New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(333, 84), .Size = New Size(75, 25), .DialogResult = DialogResult.OK}
        Controls.Add(lblMessage)
        Controls.Add(btnOK)
        AcceptButton = btnOK
    End Sub

End Class
