<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectFromMasterList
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
        Me.lsbValues = New System.Windows.Forms.ListBox()
        Me.txtPropertyName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.butOK = New System.Windows.Forms.Button()
        Me.butCancel = New System.Windows.Forms.Button()
        Me.grpbSelect = New System.Windows.Forms.GroupBox()
        Me.butAddNew = New System.Windows.Forms.Button()
        Me.grpbSelect.SuspendLayout()
        Me.SuspendLayout()
        '
        'lsbValues
        '
        Me.lsbValues.FormattingEnabled = True
        Me.lsbValues.Location = New System.Drawing.Point(6, 19)
        Me.lsbValues.Name = "lsbValues"
        Me.lsbValues.Size = New System.Drawing.Size(307, 238)
        Me.lsbValues.TabIndex = 0
        '
        'txtPropertyName
        '
        Me.txtPropertyName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtPropertyName.Location = New System.Drawing.Point(6, 229)
        Me.txtPropertyName.Name = "txtPropertyName"
        Me.txtPropertyName.Size = New System.Drawing.Size(212, 20)
        Me.txtPropertyName.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 210)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 13)
        Me.Label3.TabIndex = 122
        Me.Label3.Text = "Name"
        '
        'butOK
        '
        Me.butOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.butOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.butOK.Enabled = False
        Me.butOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butOK.Location = New System.Drawing.Point(82, 266)
        Me.butOK.Name = "butOK"
        Me.butOK.Size = New System.Drawing.Size(75, 25)
        Me.butOK.TabIndex = 1
        Me.butOK.Text = "OK"
        Me.butOK.UseVisualStyleBackColor = True
        '
        'butCancel
        '
        Me.butCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butCancel.Location = New System.Drawing.Point(161, 266)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 25)
        Me.butCancel.TabIndex = 0
        Me.butCancel.Text = "Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'grpbSelect
        '
        Me.grpbSelect.Controls.Add(Me.lsbValues)
        Me.grpbSelect.Controls.Add(Me.butAddNew)
        Me.grpbSelect.Controls.Add(Me.txtPropertyName)
        Me.grpbSelect.Controls.Add(Me.Label3)
        Me.grpbSelect.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpbSelect.Location = New System.Drawing.Point(0, 0)
        Me.grpbSelect.Name = "grpbSelect"
        Me.grpbSelect.Size = New System.Drawing.Size(318, 261)
        Me.grpbSelect.TabIndex = 2
        Me.grpbSelect.TabStop = False
        '
        'butAddNew
        '
        Me.butAddNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butAddNew.Enabled = False
        Me.butAddNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butAddNew.Location = New System.Drawing.Point(223, 226)
        Me.butAddNew.Name = "butAddNew"
        Me.butAddNew.Size = New System.Drawing.Size(90, 25)
        Me.butAddNew.TabIndex = 2
        Me.butAddNew.Text = "Add New"
        Me.butAddNew.UseVisualStyleBackColor = True
        '
        'txtPropertyName
        '
        Me.txtPropertyName.AccessibleName = "txtPropertyName"
        Me.Label3.AccessibleName = "Label3"
        Me.butOK.AccessibleName = "butOK"
        Me.butCancel.AccessibleName = "butCancel"
        Me.grpbSelect.AccessibleName = "grpbSelect"
        Me.butAddNew.AccessibleName = "butAddNew"
        '
        'SelectFromMasterList
        '
        Me.AcceptButton = Me.butOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.butCancel
        Me.ClientSize = New System.Drawing.Size(318, 295)
        Me.Controls.Add(Me.grpbSelect)
        Me.Controls.Add(Me.butOK)
        Me.Controls.Add(Me.butCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "SelectFromMasterList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Select Property"
        Me.grpbSelect.ResumeLayout(False)
        Me.grpbSelect.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtPropertyName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lsbValues As System.Windows.Forms.ListBox
    Friend WithEvents butOK As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents grpbSelect As System.Windows.Forms.GroupBox
    Friend WithEvents butAddNew As System.Windows.Forms.Button
End Class
