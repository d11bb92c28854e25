Imports VestLocalization

''' <summary>
''' Asks, when a component with accessories is put into the parts list, whether its accessories go
''' in too: Yes or No. "Do not ask again" keeps the answer in the drawing settings given (the
''' caller saves them): ShowExcludeAccDialog off, ExcludeAccessories the answer, which the caller
''' then takes without asking.
''' </summary>
Public Class FExcludeAccessories
    Inherits System.Windows.Forms.Form

    Private Shared resManager As ResManager
    Private ReadOnly oSettings As HyDrawCAD2022_Utility.Settings
    Private ReadOnly lblQuestion As New Label With {.AutoSize = False, .Location = New Point(12, 12), .Size = New Size(320, 40)}
    Private ReadOnly chkDoNotAsk As New CheckBox With {.Text = "Do not ask again", .Location = New Point(12, 58), .AutoSize = True}
    Private ReadOnly btnYes As New Button With {.Text = "Yes", .DialogResult = DialogResult.Yes, .Location = New Point(176, 86)}
    Private ReadOnly btnNo As New Button With {.Text = "No", .DialogResult = DialogResult.No, .Location = New Point(257, 86)}

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New(ByVal oDrawingSettings As HyDrawCAD2022_Utility.Settings)
        oSettings = oDrawingSettings
        Text = "Include in Parts List"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(344, 121)
        lblQuestion.Text = "Include the accessories of the component in the parts list too?"
        Controls.AddRange(New Control() {lblQuestion, chkDoNotAsk, btnYes, btnNo})
        AcceptButton = btnYes
        CancelButton = btnNo
        If resManager IsNot Nothing Then resManager.UpdateFromResourceFile(Controls, Text)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        If chkDoNotAsk.Checked Then
            oSettings.ShowExcludeAccDialog = False
            oSettings.ExcludeAccessories = (DialogResult = DialogResult.Yes)
        End If
        MyBase.OnFormClosed(e)
    End Sub

End Class
