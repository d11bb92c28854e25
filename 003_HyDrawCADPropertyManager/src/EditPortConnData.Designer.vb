<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditPortConnData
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditPortConnData))
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.lblPressure = New System.Windows.Forms.Label()
        Me.TxtPressure = New System.Windows.Forms.TextBox()
        Me.lblFlowIn = New System.Windows.Forms.Label()
        Me.TxtMaxFlow = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.listPorts = New System.Windows.Forms.ListBox()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.LblFlowUnit = New System.Windows.Forms.Label()
        Me.LblPressureUnit = New System.Windows.Forms.Label()
        Me.lblVelocityUnit = New System.Windows.Forms.Label()
        Me.LblConnUnit = New System.Windows.Forms.Label()
        Me.ChkConnSize = New System.Windows.Forms.CheckBox()
        Me.txtVelocity = New System.Windows.Forms.TextBox()
        Me.TxtConnSize = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.AccessibleName = "OK_Button"
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(151, 132)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 25)
        Me.OK_Button.TabIndex = 1
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.AccessibleName = "Cancel_Button"
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(231, 132)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 25)
        Me.Cancel_Button.TabIndex = 0
        Me.Cancel_Button.Text = "Cancel"
        '
        'lblPressure
        '
        Me.lblPressure.AccessibleName = "lblPressure"
        Me.lblPressure.AutoSize = True
        Me.lblPressure.Location = New System.Drawing.Point(133, 60)
        Me.lblPressure.Name = "lblPressure"
        Me.lblPressure.Size = New System.Drawing.Size(48, 13)
        Me.lblPressure.TabIndex = 9
        Me.lblPressure.Text = "Pressure"
        Me.lblPressure.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtPressure
        '
        Me.TxtPressure.AccessibleName = "TxtPressure"
        Me.TxtPressure.Enabled = False
        Me.TxtPressure.Location = New System.Drawing.Point(188, 57)
        Me.TxtPressure.Name = "TxtPressure"
        Me.TxtPressure.Size = New System.Drawing.Size(87, 20)
        Me.TxtPressure.TabIndex = 4
        '
        'lblFlowIn
        '
        Me.lblFlowIn.AccessibleName = "lblFlowIn"
        Me.lblFlowIn.AutoSize = True
        Me.lblFlowIn.Location = New System.Drawing.Point(145, 30)
        Me.lblFlowIn.Name = "lblFlowIn"
        Me.lblFlowIn.Size = New System.Drawing.Size(29, 13)
        Me.lblFlowIn.TabIndex = 10
        Me.lblFlowIn.Text = "Flow"
        Me.lblFlowIn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtMaxFlow
        '
        Me.TxtMaxFlow.AccessibleName = "TxtMaxFlow"
        Me.TxtMaxFlow.Enabled = False
        Me.TxtMaxFlow.Location = New System.Drawing.Point(188, 27)
        Me.TxtMaxFlow.Name = "TxtMaxFlow"
        Me.TxtMaxFlow.Size = New System.Drawing.Size(87, 20)
        Me.TxtMaxFlow.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AccessibleName = "Label3"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Port name"
        '
        'listPorts
        '
        Me.listPorts.AccessibleName = "listPorts"
        Me.listPorts.FormattingEnabled = True
        Me.listPorts.Location = New System.Drawing.Point(10, 24)
        Me.listPorts.Name = "listPorts"
        Me.listPorts.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.listPorts.Size = New System.Drawing.Size(103, 95)
        Me.listPorts.Sorted = True
        Me.listPorts.TabIndex = 21
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Operating parameters"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(136, 5)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(169, 19)
        Me.GroupLine1.TabIndex = 22
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'LblFlowUnit
        '
        Me.LblFlowUnit.AccessibleName = "LblFlowUnit"
        Me.LblFlowUnit.Location = New System.Drawing.Point(278, 29)
        Me.LblFlowUnit.Name = "LblFlowUnit"
        Me.LblFlowUnit.Size = New System.Drawing.Size(43, 25)
        Me.LblFlowUnit.TabIndex = 23
        Me.LblFlowUnit.Text = "lpm"
        '
        'LblPressureUnit
        '
        Me.LblPressureUnit.AccessibleName = "LblPressureUnit"
        Me.LblPressureUnit.Location = New System.Drawing.Point(281, 57)
        Me.LblPressureUnit.Name = "LblPressureUnit"
        Me.LblPressureUnit.Size = New System.Drawing.Size(35, 31)
        Me.LblPressureUnit.TabIndex = 23
        Me.LblPressureUnit.Text = "lpm"
        '
        'lblVelocityUnit
        '
        Me.lblVelocityUnit.AccessibleName = "lblVelocityUnit"
        Me.lblVelocityUnit.AutoSize = True
        Me.lblVelocityUnit.Location = New System.Drawing.Point(271, 262)
        Me.lblVelocityUnit.Name = "lblVelocityUnit"
        Me.lblVelocityUnit.Size = New System.Drawing.Size(23, 13)
        Me.lblVelocityUnit.TabIndex = 29
        Me.lblVelocityUnit.Text = "lpm"
        '
        'LblConnUnit
        '
        Me.LblConnUnit.AccessibleName = "LblConnUnit"
        Me.LblConnUnit.AutoSize = True
        Me.LblConnUnit.Location = New System.Drawing.Point(270, 239)
        Me.LblConnUnit.Name = "LblConnUnit"
        Me.LblConnUnit.Size = New System.Drawing.Size(23, 13)
        Me.LblConnUnit.TabIndex = 30
        Me.LblConnUnit.Text = "lpm"
        '
        'ChkConnSize
        '
        Me.ChkConnSize.AccessibleName = "ChkConnSize"
        Me.ChkConnSize.AutoSize = True
        Me.ChkConnSize.BackgroundImage = CType(resources.GetObject("ChkConnSize.BackgroundImage"), System.Drawing.Image)
        Me.ChkConnSize.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ChkConnSize.Enabled = False
        Me.ChkConnSize.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ChkConnSize.Location = New System.Drawing.Point(304, 237)
        Me.ChkConnSize.Name = "ChkConnSize"
        Me.ChkConnSize.Size = New System.Drawing.Size(59, 18)
        Me.ChkConnSize.TabIndex = 26
        Me.ChkConnSize.Text = "Show"
        Me.ChkConnSize.UseVisualStyleBackColor = True
        '
        'txtVelocity
        '
        Me.txtVelocity.AccessibleName = "txtVelocity"
        Me.txtVelocity.Enabled = False
        Me.txtVelocity.Location = New System.Drawing.Point(178, 258)
        Me.txtVelocity.Name = "txtVelocity"
        Me.txtVelocity.Size = New System.Drawing.Size(87, 20)
        Me.txtVelocity.TabIndex = 25
        '
        'TxtConnSize
        '
        Me.TxtConnSize.AccessibleName = "TxtConnSize"
        Me.TxtConnSize.Enabled = False
        Me.TxtConnSize.Location = New System.Drawing.Point(178, 233)
        Me.TxtConnSize.Name = "TxtConnSize"
        Me.TxtConnSize.Size = New System.Drawing.Size(87, 20)
        Me.TxtConnSize.TabIndex = 24
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(70, 262)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 13)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Velocity"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.AccessibleName = "Label5"
        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(70, 237)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(102, 13)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "Connection dia"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'EditPortConnData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(315, 166)
        Me.Controls.Add(Me.lblVelocityUnit)
        Me.Controls.Add(Me.LblConnUnit)
        Me.Controls.Add(Me.ChkConnSize)
        Me.Controls.Add(Me.txtVelocity)
        Me.Controls.Add(Me.TxtConnSize)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LblPressureUnit)
        Me.Controls.Add(Me.LblFlowUnit)
        Me.Controls.Add(Me.GroupLine1)
        Me.Controls.Add(Me.listPorts)
        Me.Controls.Add(Me.TxtMaxFlow)
        Me.Controls.Add(Me.TxtPressure)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblFlowIn)
        Me.Controls.Add(Me.lblPressure)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EditPortConnData"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Port Operating Parameters"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents lblPressure As System.Windows.Forms.Label
    Friend WithEvents TxtPressure As System.Windows.Forms.TextBox
    Friend WithEvents lblFlowIn As System.Windows.Forms.Label
    Friend WithEvents TxtMaxFlow As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents listPorts As System.Windows.Forms.ListBox
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents LblFlowUnit As System.Windows.Forms.Label
    Friend WithEvents LblPressureUnit As System.Windows.Forms.Label
    Friend WithEvents lblVelocityUnit As System.Windows.Forms.Label
    Friend WithEvents LblConnUnit As System.Windows.Forms.Label
    Friend WithEvents ChkConnSize As System.Windows.Forms.CheckBox
    Friend WithEvents txtVelocity As System.Windows.Forms.TextBox
    Friend WithEvents TxtConnSize As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label

End Class
