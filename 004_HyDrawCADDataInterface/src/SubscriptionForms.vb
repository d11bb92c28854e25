' Two fixed-size dialogs about the online-data subscription, each localising its text through a
' ResManager made in its constructor. Both set their buttons' DialogResult, so clicking one closes
' the form and hands that result to the caller of ShowDialog. The expired dialog offers OK and
' Cancel; the details dialog has a single OK.
Imports System.Windows.Forms
Imports VestLocalization

''' <summary>
''' Tells the user that the online-data subscription has expired: OK goes on without online data,
''' Cancel stops the search.
''' </summary>
Public Class SubscriptionExpired
    Inherits Form

    Public Sub New()
        Dim oResManager As New ResManager
        Text = Application.ProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ClientSize = New Drawing.Size(340, 110)
        Dim oLabel As New Label With {.Text = oResManager.GetString("YourSubscrptionHasBeenExpired")}
        oLabel.SetBounds(12, 12, 316, 50)
        Dim oOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        oOK.SetBounds(172, 75, 75, 23)
        Dim oCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        oCancel.SetBounds(253, 75, 75, 23)
        Controls.AddRange({oLabel, oOK, oCancel})
        ' Enter counts as OK and Escape as Cancel, so the caller gets the same result from the
        ' keyboard as from the buttons.
        AcceptButton = oOK
        CancelButton = oCancel
    End Sub

End Class

''' <summary>
''' Shows the online-data subscription: its start and expiry, the serial number and the version.
''' </summary>
Public Class SubscriptionDetails
    Inherits Form

    Public Sub New(ByVal StartDate As Date, ByVal ExpiryDate As Date, ByVal SerialNo As String, ByVal Version As String)
        Dim oResManager As New ResManager
        Text = Application.ProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ClientSize = New Drawing.Size(340, 150)
        ' Three lines: the serial number, the version, then the start date, the localised
        ' expiration label and the expiry date, both dates in the current culture's short format.
        Dim oLabel As New Label With {.Text = String.Join(vbNewLine, SerialNo, Version, StartDate.ToShortDateString() & " - " & oResManager.GetString("ExpirationDate") & " " & ExpiryDate.ToShortDateString())}
        oLabel.SetBounds(12, 12, 316, 90)
        Dim oOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        oOK.SetBounds(253, 115, 75, 23)
        Controls.AddRange({oLabel, oOK})
        ' No CancelButton is set, so Escape does not close this dialog.
        AcceptButton = oOK
    End Sub

End Class
