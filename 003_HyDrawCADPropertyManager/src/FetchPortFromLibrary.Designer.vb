<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FetchPortFromLibrary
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
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.RadReturnLine = New System.Windows.Forms.RadioButton()
        Me.RadPressureLine = New System.Windows.Forms.RadioButton()
        Me.lblPressure = New System.Windows.Forms.Label()
        Me.txtPressure = New System.Windows.Forms.TextBox()
        Me.lblFlow = New System.Windows.Forms.Label()
        Me.TxtFlow = New System.Windows.Forms.TextBox()
        Me.ComboPortType = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboPortSize = New System.Windows.Forms.ComboBox()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblItemID = New System.Windows.Forms.Label()
        Me.txtItemID = New System.Windows.Forms.TextBox()
        Me.chkShowDialog = New System.Windows.Forms.CheckBox()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.PanelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.AccessibleName = "OK_Button"
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(126, 308)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 25)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.AccessibleName = "Cancel_Button"
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(206, 308)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 25)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.CausesValidation = False
        '
        'RadReturnLine
        '
        Me.RadReturnLine.AccessibleName = "RadReturnLine"
        Me.RadReturnLine.AutoSize = True
        Me.RadReturnLine.Location = New System.Drawing.Point(10, 28)
        Me.RadReturnLine.Name = "RadReturnLine"
        Me.RadReturnLine.Size = New System.Drawing.Size(97, 17)
        Me.RadReturnLine.TabIndex = 3
        Me.RadReturnLine.Text = "Return line port"
        Me.RadReturnLine.UseVisualStyleBackColor = True
        '
        'RadPressureLine
        '
        Me.RadPressureLine.AccessibleName = "RadPressureLine"
        Me.RadPressureLine.AutoSize = True
        Me.RadPressureLine.Checked = True
        Me.RadPressureLine.Location = New System.Drawing.Point(10, 8)
        Me.RadPressureLine.Name = "RadPressureLine"
        Me.RadPressureLine.Size = New System.Drawing.Size(106, 17)
        Me.RadPressureLine.TabIndex = 2
        Me.RadPressureLine.TabStop = True
        Me.RadPressureLine.Text = "Pressure line port"
        Me.RadPressureLine.UseVisualStyleBackColor = True
        '
        'lblPressure
        '
        Me.lblPressure.AccessibleName = "lblPressure"
        Me.lblPressure.AutoSize = True
        Me.lblPressure.Location = New System.Drawing.Point(7, 51)
        Me.lblPressure.Name = "lblPressure"
        Me.lblPressure.Size = New System.Drawing.Size(48, 13)
        Me.lblPressure.TabIndex = 9
        Me.lblPressure.Text = "Pressure"
        '
        'txtPressure
        '
        Me.txtPressure.AccessibleName = "txtPressure"
        Me.txtPressure.Location = New System.Drawing.Point(10, 68)
        Me.txtPressure.Name = "txtPressure"
        Me.txtPressure.Size = New System.Drawing.Size(130, 20)
        Me.txtPressure.TabIndex = 4
        '
        'lblFlow
        '
        Me.lblFlow.AccessibleName = "lblFlow"
        Me.lblFlow.AutoSize = True
        Me.lblFlow.Location = New System.Drawing.Point(147, 51)
        Me.lblFlow.Name = "lblFlow"
        Me.lblFlow.Size = New System.Drawing.Size(29, 13)
        Me.lblFlow.TabIndex = 10
        Me.lblFlow.Text = "Flow"
        '
        'TxtFlow
        '
        Me.TxtFlow.AccessibleName = "TxtFlow"
        Me.TxtFlow.Location = New System.Drawing.Point(150, 68)
        Me.TxtFlow.Name = "TxtFlow"
        Me.TxtFlow.Size = New System.Drawing.Size(130, 20)
        Me.TxtFlow.TabIndex = 5
        '
        'ComboPortType
        '
        Me.ComboPortType.AccessibleName = "ComboPortType"
        Me.ComboPortType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPortType.FormattingEnabled = True
        Me.ComboPortType.Location = New System.Drawing.Point(10, 114)
        Me.ComboPortType.Name = "ComboPortType"
        Me.ComboPortType.Size = New System.Drawing.Size(270, 21)
        Me.ComboPortType.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AccessibleName = "Label3"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 96)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(49, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Port type"
        '
        'ComboPortSize
        '
        Me.ComboPortSize.AccessibleName = "ComboPortSize"
        Me.ComboPortSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPortSize.FormattingEnabled = True
        Me.ComboPortSize.Location = New System.Drawing.Point(10, 159)
        Me.ComboPortSize.Name = "ComboPortSize"
        Me.ComboPortSize.Size = New System.Drawing.Size(270, 21)
        Me.ComboPortSize.TabIndex = 7
        '
        'txtDescription
        '
        Me.txtDescription.AccessibleName = "txtDescription"
        Me.txtDescription.Enabled = False
        Me.txtDescription.Location = New System.Drawing.Point(10, 206)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(270, 20)
        Me.txtDescription.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.AccessibleName = "Label4"
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 143)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Port size"
        '
        'Label5
        '
        Me.Label5.AccessibleName = "Label5"
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 188)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Description"
        '
        'lblItemID
        '
        Me.lblItemID.AccessibleName = "lblItemID"
        Me.lblItemID.AutoSize = True
        Me.lblItemID.Location = New System.Drawing.Point(4, 228)
        Me.lblItemID.Name = "lblItemID"
        Me.lblItemID.Size = New System.Drawing.Size(41, 13)
        Me.lblItemID.TabIndex = 14
        Me.lblItemID.Text = "Item ID"
        '
        'txtItemID
        '
        Me.txtItemID.AccessibleName = "txtItemID"
        Me.txtItemID.Location = New System.Drawing.Point(7, 245)
        Me.txtItemID.Name = "txtItemID"
        Me.txtItemID.Size = New System.Drawing.Size(121, 20)
        Me.txtItemID.TabIndex = 15
        '
        'chkShowDialog
        '
        Me.chkShowDialog.AccessibleName = "chkShowDialog"
        Me.chkShowDialog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkShowDialog.Location = New System.Drawing.Point(140, 240)
        Me.chkShowDialog.Name = "chkShowDialog"
        Me.chkShowDialog.Size = New System.Drawing.Size(147, 30)
        Me.chkShowDialog.TabIndex = 16
        Me.chkShowDialog.Text = "Don't show again"
        Me.chkShowDialog.UseVisualStyleBackColor = True
        '
        'PanelMain
        '
        Me.PanelMain.AccessibleName = "PanelMain"
        Me.PanelMain.Controls.Add(Me.RadPressureLine)
        Me.PanelMain.Controls.Add(Me.OK_Button)
        Me.PanelMain.Controls.Add(Me.chkShowDialog)
        Me.PanelMain.Controls.Add(Me.Cancel_Button)
        Me.PanelMain.Controls.Add(Me.RadReturnLine)
        Me.PanelMain.Controls.Add(Me.txtItemID)
        Me.PanelMain.Controls.Add(Me.lblPressure)
        Me.PanelMain.Controls.Add(Me.lblItemID)
        Me.PanelMain.Controls.Add(Me.lblFlow)
        Me.PanelMain.Controls.Add(Me.ComboPortSize)
        Me.PanelMain.Controls.Add(Me.Label3)
        Me.PanelMain.Controls.Add(Me.ComboPortType)
        Me.PanelMain.Controls.Add(Me.Label4)
        Me.PanelMain.Controls.Add(Me.txtDescription)
        Me.PanelMain.Controls.Add(Me.Label5)
        Me.PanelMain.Controls.Add(Me.TxtFlow)
        Me.PanelMain.Controls.Add(Me.txtPressure)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.Location = New System.Drawing.Point(0, 0)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(290, 342)
        Me.PanelMain.TabIndex = 17
        '
        'FetchPortFromLibrary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(290, 342)
        Me.Controls.Add(Me.PanelMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FetchPortFromLibrary"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Fetch Port from Library"
        Me.PanelMain.ResumeLayout(False)
        Me.PanelMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents RadReturnLine As RadioButton
    Friend WithEvents RadPressureLine As RadioButton
    Friend WithEvents lblPressure As Label
    Friend WithEvents txtPressure As TextBox
    Friend WithEvents lblFlow As Label
    Friend WithEvents TxtFlow As TextBox
    Friend WithEvents ComboPortType As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents ComboPortSize As ComboBox
    Friend WithEvents txtDescription As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents lblItemID As System.Windows.Forms.Label
    Friend WithEvents txtItemID As System.Windows.Forms.TextBox
    Friend WithEvents chkShowDialog As System.Windows.Forms.CheckBox
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
End Class
