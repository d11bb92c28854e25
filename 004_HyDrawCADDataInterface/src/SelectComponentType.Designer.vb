<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectComponentType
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectComponentType))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.comblsbValues = New System.Windows.Forms.ComboBox()
        Me.butOK = New System.Windows.Forms.Button()
        Me.butCancel = New System.Windows.Forms.Button()
        Me.RbtnAccessory = New System.Windows.Forms.RadioButton()
        Me.RbtnComponent = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RbtnComponent)
        Me.GroupBox1.Controls.Add(Me.RbtnAccessory)
        Me.GroupBox1.Controls.Add(Me.comblsbValues)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(404, 436)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Available component types"
        '
        'comblsbValues
        '
        Me.comblsbValues.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.comblsbValues.FormattingEnabled = True
        Me.comblsbValues.Location = New System.Drawing.Point(6, 48)
        Me.comblsbValues.Name = "comblsbValues"
        Me.comblsbValues.Size = New System.Drawing.Size(392, 384)
        Me.comblsbValues.TabIndex = 2
        '
        'butOK
        '
        Me.butOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.butOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.butOK.Enabled = False
        Me.butOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butOK.Location = New System.Drawing.Point(127, 443)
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
        Me.butCancel.Location = New System.Drawing.Point(204, 443)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 25)
        Me.butCancel.TabIndex = 0
        Me.butCancel.Text = "Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'RbtnAccessory
        '
        Me.RbtnAccessory.AutoSize = True
        Me.RbtnAccessory.Location = New System.Drawing.Point(12, 20)
        Me.RbtnAccessory.Name = "RbtnAccessory"
        Me.RbtnAccessory.Size = New System.Drawing.Size(82, 17)
        Me.RbtnAccessory.TabIndex = 3
        Me.RbtnAccessory.TabStop = True
        Me.RbtnAccessory.Text = "Accessories"
        Me.RbtnAccessory.UseVisualStyleBackColor = True
        '
        'RbtnComponent
        '
        Me.RbtnComponent.AutoSize = True
        Me.RbtnComponent.Location = New System.Drawing.Point(234, 20)
        Me.RbtnComponent.Name = "RbtnComponent"
        Me.RbtnComponent.Size = New System.Drawing.Size(84, 17)
        Me.RbtnComponent.TabIndex = 4
        Me.RbtnComponent.TabStop = True
        Me.RbtnComponent.Text = "Components"
        Me.RbtnComponent.UseVisualStyleBackColor = True
        '
        'SelectComponentType
        '
        Me.GroupBox1.AccessibleName = "GroupBox1"
        Me.comblsbValues.AccessibleName = "comblsbValues"
        Me.butOK.AccessibleName = "butOK"
        Me.butCancel.AccessibleName = "butCancel"
        Me.RbtnAccessory.AccessibleName = "RbtnAccessory"
        Me.RbtnComponent.AccessibleName = "RbtnComponent"
        Me.AcceptButton = Me.butOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.butCancel
        Me.ClientSize = New System.Drawing.Size(404, 472)
        Me.Controls.Add(Me.butOK)
        Me.Controls.Add(Me.butCancel)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SelectComponentType"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Select Component Type"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents butOK As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents comblsbValues As System.Windows.Forms.ComboBox
    Friend WithEvents RbtnAccessory As System.Windows.Forms.RadioButton
    Friend WithEvents RbtnComponent As System.Windows.Forms.RadioButton
End Class
