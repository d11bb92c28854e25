<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectManufacturer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectManufacturer))
        Me.txtPropertyName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lsbValues = New System.Windows.Forms.ComboBox()
        Me.butAddNew = New System.Windows.Forms.Button()
        Me.butOK = New System.Windows.Forms.Button()
        Me.butCancel = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtPropertyName
        '
        Me.txtPropertyName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPropertyName.Location = New System.Drawing.Point(10, 316)
        Me.txtPropertyName.Name = "txtPropertyName"
        Me.txtPropertyName.Size = New System.Drawing.Size(233, 20)
        Me.txtPropertyName.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 298)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 13)
        Me.Label3.TabIndex = 122
        Me.Label3.Text = "Name"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lsbValues)
        Me.GroupBox1.Controls.Add(Me.butAddNew)
        Me.GroupBox1.Controls.Add(Me.txtPropertyName)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(345, 294)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        '
        'lsbValues
        '
        Me.lsbValues.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.lsbValues.FormattingEnabled = True
        Me.lsbValues.Location = New System.Drawing.Point(8, 11)
        Me.lsbValues.Name = "lsbValues"
        Me.lsbValues.Size = New System.Drawing.Size(331, 280)
        Me.lsbValues.Sorted = True
        Me.lsbValues.TabIndex = 123
        '
        'butAddNew
        '
        Me.butAddNew.Enabled = False
        Me.butAddNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butAddNew.Location = New System.Drawing.Point(249, 313)
        Me.butAddNew.Name = "butAddNew"
        Me.butAddNew.Size = New System.Drawing.Size(90, 25)
        Me.butAddNew.TabIndex = 3
        Me.butAddNew.Text = "Add New"
        Me.butAddNew.UseVisualStyleBackColor = True
        '
        'butOK
        '
        Me.butOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.butOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.butOK.Enabled = False
        Me.butOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butOK.Location = New System.Drawing.Point(96, 305)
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
        Me.butCancel.Location = New System.Drawing.Point(173, 305)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 25)
        Me.butCancel.TabIndex = 0
        Me.butCancel.Text = "Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'txtPropertyName
        '
        Me.txtPropertyName.AccessibleName = "txtPropertyName"
        Me.Label3.AccessibleName = "Label3"
        Me.GroupBox1.AccessibleName = "GroupBox1"
        Me.lsbValues.AccessibleName = "lsbValues"
        Me.butAddNew.AccessibleName = "butAddNew"
        Me.butOK.AccessibleName = "butOK"
        Me.butCancel.AccessibleName = "butCancel"
        '
        'SelectManufacturer
        '
        Me.AcceptButton = Me.butOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.butCancel
        Me.ClientSize = New System.Drawing.Size(345, 335)
        Me.Controls.Add(Me.butOK)
        Me.Controls.Add(Me.butCancel)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SelectManufacturer"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Select Manufacturer"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtPropertyName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents butAddNew As System.Windows.Forms.Button
    Friend WithEvents butOK As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents lsbValues As System.Windows.Forms.ComboBox
End Class
