<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectNewAccessory
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButOk = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.LSAccCompType = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ChkCompAsAcc = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'ButOk
        '
        Me.ButOk.AccessibleName = "ButOk"
        Me.ButOk.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ButOk.Enabled = False
        Me.ButOk.Location = New System.Drawing.Point(220, 404)
        Me.ButOk.Name = "ButOk"
        Me.ButOk.Size = New System.Drawing.Size(75, 25)
        Me.ButOk.TabIndex = 0
        Me.ButOk.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.AccessibleName = "Cancel_Button"
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(300, 404)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 25)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'LSAccCompType
        '
        Me.LSAccCompType.AccessibleName = "LSAccCompType"
        Me.LSAccCompType.FormattingEnabled = True
        Me.LSAccCompType.Location = New System.Drawing.Point(10, 49)
        Me.LSAccCompType.Name = "LSAccCompType"
        Me.LSAccCompType.Size = New System.Drawing.Size(364, 342)
        Me.LSAccCompType.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Component Type"
        '
        'ChkCompAsAcc
        '
        Me.ChkCompAsAcc.AutoSize = True
        Me.ChkCompAsAcc.Location = New System.Drawing.Point(10, 9)
        Me.ChkCompAsAcc.Name = "ChkCompAsAcc"
        Me.ChkCompAsAcc.Size = New System.Drawing.Size(166, 17)
        Me.ChkCompAsAcc.TabIndex = 5
        Me.ChkCompAsAcc.Text = "Use component as accessory"
        Me.ChkCompAsAcc.UseVisualStyleBackColor = True
        '
        'SelectNewAccessory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(384, 438)
        Me.Controls.Add(Me.ChkCompAsAcc)
        Me.Controls.Add(Me.ButOk)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LSAccCompType)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectNewAccessory"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add New Accessory"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButOk As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents LSAccCompType As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ChkCompAsAcc As System.Windows.Forms.CheckBox
End Class
