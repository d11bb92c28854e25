Imports System.Windows.Forms

''' <summary>
''' How the program tells the user of a failure and shows its own information.
''' </summary>
Public Class HyDrawException

    ''' <summary>
    ''' Shows the message of a failed data-service call; with bRethrow the exception is thrown
    ''' again after it is shown, else the caller goes on.
    ''' </summary>
    Public Sub ProcessServiceException(ByVal ex As Exception, ByVal bRethrow As Boolean)
        MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        If bRethrow Then Throw ex
    End Sub

    ''' <summary>
    ''' Shows the program's name and version.
    ''' </summary>
    Public Sub ShowHyDrawInformation()
        MessageBox.Show(Application.ProductName & " " & Application.ProductVersion, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Class

''' <summary>
''' The program's exception handling as a type to import under an alias (no member is called).
''' </summary>
Public Class clsException
End Class

''' <summary>
''' A message box for a longer text (e.g. the list of users online), which it shows read-only
''' with an OK button.
''' </summary>
Public Class UserOnlineMsgBox
    Inherits Form

    Public Sub New(ByVal Msg As String)
        Text = Application.ProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ClientSize = New Drawing.Size(360, 220)
        Dim oOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        oOK.SetBounds(ClientSize.Width - 87, ClientSize.Height - 35, 75, 23)
        Dim oText As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Text = Msg}
        oText.SetBounds(12, 12, ClientSize.Width - 24, ClientSize.Height - 59)
        Controls.Add(oText)
        Controls.Add(oOK)
        AcceptButton = oOK
    End Sub

End Class
