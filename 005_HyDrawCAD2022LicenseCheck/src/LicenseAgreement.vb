Imports System.IO

''' <summary>
''' Shows the product's licence agreement, the document "License Agreement.rtf" beside this assembly,
''' read-only, with an OK button. Its texts are localised through the resource manager that
''' SetResourceManager hands over before the form is made.
''' </summary>
Public Class LicenseAgreement
    Inherits Form

    Private Shared oResManager As VestLocalization.ResManager
    Private ReadOnly RtbAgreement As New RichTextBox
    Private ReadOnly BtnOK As New Button

    Public Shared Sub SetResourceManager(ByVal ResManager As VestLocalization.ResManager)
        oResManager = ResManager
    End Sub

    Public Sub New()
        Text = "License Agreement"
        ClientSize = New Size(560, 420)
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        RtbAgreement.ReadOnly = True
        RtbAgreement.SetBounds(8, 8, 544, 370)
        RtbAgreement.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        BtnOK.Text = "OK"
        BtnOK.DialogResult = DialogResult.OK
        BtnOK.SetBounds(472, 386, 80, 26)
        BtnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Controls.AddRange({RtbAgreement, BtnOK})
        AcceptButton = BtnOK
        Dim sDocument As String = Path.Combine(Path.GetDirectoryName(GetType(LicenseAgreement).Assembly.Location), "License Agreement.rtf")
        If File.Exists(sDocument) Then RtbAgreement.LoadFile(sDocument)
        If oResManager IsNot Nothing Then
            Dim sCaption As String = Text
            oResManager.UpdateFromResourceFile(Controls, sCaption)
            Text = sCaption
        End If
    End Sub

End Class
