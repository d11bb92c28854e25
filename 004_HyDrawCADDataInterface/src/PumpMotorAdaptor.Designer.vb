<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PumpMotorAdaptor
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
        Dim dataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim dataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim dataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TxtFrameSize = New System.Windows.Forms.TextBox()
        Me.TxtMotorShaftLength = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TxtPumpMount = New System.Windows.Forms.TextBox()
        Me.TxtPumpShaftLength = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtFacetoFaceLength = New System.Windows.Forms.TextBox()
        Me.rbLocalComponentData = New System.Windows.Forms.RadioButton()
        Me.rbVESTOnlineData = New System.Windows.Forms.RadioButton()
        Me.LblManufacturer = New System.Windows.Forms.Label()
        Me.LblModelCodeorpartnumber = New System.Windows.Forms.Label()
        Me.TxtModelCodeorpartnumber = New System.Windows.Forms.TextBox()
        Me.ButtnClear = New System.Windows.Forms.Button()
        Me.ButtSearch = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PanelFirstSearchProperty = New System.Windows.Forms.Panel()
        Me.ComManufacturer = New HyDrawCAD_DataInterface.VESTCheckComboBox.CheckedComboBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.DGVSearchResults = New HyDrawCAD_DataInterface.SafeDataGridView()
        Me.ModelCodeID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ModelCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BaseModel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Description = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Manufacturer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Length = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PanelFirstSearchProperty.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.DGVSearchResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.AccessibleName = "OK_Button"
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(323, 265)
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
        Me.Cancel_Button.Location = New System.Drawing.Point(403, 265)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 25)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'Label4
        '
        Me.Label4.AccessibleName = "Label4"
        Me.Label4.Location = New System.Drawing.Point(326, 53)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(140, 26)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Minimum face to face Length"
        '
        'GroupLine2
        '
        Me.GroupLine2.AccessibleName = "GroupLine2"
        Me.GroupLine2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupLine2.Caption = "Search results"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(7, 2)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(470, 21)
        Me.GroupLine2.TabIndex = 132
        Me.GroupLine2.TabStop = False
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleName = "GroupBox1"
        Me.GroupBox1.Controls.Add(Me.TxtFrameSize)
        Me.GroupBox1.Controls.Add(Me.TxtMotorShaftLength)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(149, 106)
        Me.GroupBox1.TabIndex = 133
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Motor"
        '
        'TxtFrameSize
        '
        Me.TxtFrameSize.AccessibleName = "TxtFrameSize"
        Me.TxtFrameSize.Location = New System.Drawing.Point(10, 33)
        Me.TxtFrameSize.Name = "TxtFrameSize"
        Me.TxtFrameSize.Size = New System.Drawing.Size(134, 20)
        Me.TxtFrameSize.TabIndex = 2
        '
        'TxtMotorShaftLength
        '
        Me.TxtMotorShaftLength.AccessibleName = "TxtMotorShaftLength"
        Me.TxtMotorShaftLength.Location = New System.Drawing.Point(10, 74)
        Me.TxtMotorShaftLength.Name = "TxtMotorShaftLength"
        Me.TxtMotorShaftLength.Size = New System.Drawing.Size(134, 20)
        Me.TxtMotorShaftLength.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Shaft Length"
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Frame Size"
        '
        'GroupBox2
        '
        Me.GroupBox2.AccessibleName = "GroupBox2"
        Me.GroupBox2.Controls.Add(Me.TxtPumpMount)
        Me.GroupBox2.Controls.Add(Me.TxtPumpShaftLength)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Location = New System.Drawing.Point(169, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(149, 106)
        Me.GroupBox2.TabIndex = 133
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Pump"
        '
        'TxtPumpMount
        '
        Me.TxtPumpMount.AccessibleName = "TxtPumpMount"
        Me.TxtPumpMount.Location = New System.Drawing.Point(10, 33)
        Me.TxtPumpMount.Name = "TxtPumpMount"
        Me.TxtPumpMount.Size = New System.Drawing.Size(134, 20)
        Me.TxtPumpMount.TabIndex = 2
        '
        'TxtPumpShaftLength
        '
        Me.TxtPumpShaftLength.AccessibleName = "TxtPumpShaftLength"
        Me.TxtPumpShaftLength.Location = New System.Drawing.Point(10, 74)
        Me.TxtPumpShaftLength.Name = "TxtPumpShaftLength"
        Me.TxtPumpShaftLength.Size = New System.Drawing.Size(134, 20)
        Me.TxtPumpShaftLength.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AccessibleName = "Label5"
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 58)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(68, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Shaft Length"
        '
        'Label6
        '
        Me.Label6.AccessibleName = "Label6"
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 17)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(37, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Mount"
        '
        'TxtFacetoFaceLength
        '
        Me.TxtFacetoFaceLength.AccessibleName = "TxtFacetoFaceLength"
        Me.TxtFacetoFaceLength.Location = New System.Drawing.Point(328, 82)
        Me.TxtFacetoFaceLength.Name = "TxtFacetoFaceLength"
        Me.TxtFacetoFaceLength.ReadOnly = True
        Me.TxtFacetoFaceLength.Size = New System.Drawing.Size(149, 20)
        Me.TxtFacetoFaceLength.TabIndex = 134
        '
        'rbLocalComponentData
        '
        Me.rbLocalComponentData.AccessibleName = "rbLocalComponentData"
        Me.rbLocalComponentData.AutoSize = True
        Me.rbLocalComponentData.Location = New System.Drawing.Point(328, 8)
        Me.rbLocalComponentData.Name = "rbLocalComponentData"
        Me.rbLocalComponentData.Size = New System.Drawing.Size(94, 17)
        Me.rbLocalComponentData.TabIndex = 135
        Me.rbLocalComponentData.Text = "My local library"
        Me.rbLocalComponentData.UseVisualStyleBackColor = True
        '
        'rbVESTOnlineData
        '
        Me.rbVESTOnlineData.AccessibleName = "rbVESTOnlineData"
        Me.rbVESTOnlineData.AutoSize = True
        Me.rbVESTOnlineData.Location = New System.Drawing.Point(328, 28)
        Me.rbVESTOnlineData.Name = "rbVESTOnlineData"
        Me.rbVESTOnlineData.Size = New System.Drawing.Size(126, 17)
        Me.rbVESTOnlineData.TabIndex = 136
        Me.rbVESTOnlineData.Text = "partsdata.example"
        Me.rbVESTOnlineData.UseVisualStyleBackColor = True
        '
        'LblManufacturer
        '
        Me.LblManufacturer.AccessibleName = "LblManufacturer"
        Me.LblManufacturer.AutoSize = True
        Me.LblManufacturer.Location = New System.Drawing.Point(8, 8)
        Me.LblManufacturer.Name = "LblManufacturer"
        Me.LblManufacturer.Size = New System.Drawing.Size(70, 13)
        Me.LblManufacturer.TabIndex = 148
        Me.LblManufacturer.Text = "Manufacturer"
        '
        'LblModelCodeorpartnumber
        '
        Me.LblModelCodeorpartnumber.AccessibleName = "LblModelCode"
        Me.LblModelCodeorpartnumber.AutoSize = True
        Me.LblModelCodeorpartnumber.Location = New System.Drawing.Point(167, 8)
        Me.LblModelCodeorpartnumber.Name = "LblModelCodeorpartnumber"
        Me.LblModelCodeorpartnumber.Size = New System.Drawing.Size(64, 13)
        Me.LblModelCodeorpartnumber.TabIndex = 150
        Me.LblModelCodeorpartnumber.Text = "Model Code"
        '
        'TxtModelCodeorpartnumber
        '
        Me.TxtModelCodeorpartnumber.AccessibleName = "TxtModelCode"
        Me.TxtModelCodeorpartnumber.Location = New System.Drawing.Point(169, 24)
        Me.TxtModelCodeorpartnumber.Name = "TxtModelCodeorpartnumber"
        Me.TxtModelCodeorpartnumber.Size = New System.Drawing.Size(149, 20)
        Me.TxtModelCodeorpartnumber.TabIndex = 152
        '
        'ButtnClear
        '
        Me.ButtnClear.AccessibleName = "ButtnClear"
        Me.ButtnClear.Location = New System.Drawing.Point(405, 21)
        Me.ButtnClear.Name = "ButtnClear"
        Me.ButtnClear.Size = New System.Drawing.Size(73, 25)
        Me.ButtnClear.TabIndex = 192
        Me.ButtnClear.Text = "Reset"
        Me.ButtnClear.UseVisualStyleBackColor = True
        '
        'ButtSearch
        '
        Me.ButtSearch.AccessibleName = "ButtSearch"
        Me.ButtSearch.Location = New System.Drawing.Point(327, 21)
        Me.ButtSearch.Name = "ButtSearch"
        Me.ButtSearch.Size = New System.Drawing.Size(73, 25)
        Me.ButtSearch.TabIndex = 193
        Me.ButtSearch.Text = "Search"
        Me.ButtSearch.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.rbVESTOnlineData)
        Me.Panel1.Controls.Add(Me.rbLocalComponentData)
        Me.Panel1.Controls.Add(Me.TxtFacetoFaceLength)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(487, 113)
        Me.Panel1.TabIndex = 195
        '
        'PanelFirstSearchProperty
        '
        Me.PanelFirstSearchProperty.AutoSize = True
        Me.PanelFirstSearchProperty.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PanelFirstSearchProperty.Controls.Add(Me.ComManufacturer)
        Me.PanelFirstSearchProperty.Controls.Add(Me.ButtnClear)
        Me.PanelFirstSearchProperty.Controls.Add(Me.ButtSearch)
        Me.PanelFirstSearchProperty.Controls.Add(Me.TxtModelCodeorpartnumber)
        Me.PanelFirstSearchProperty.Controls.Add(Me.LblModelCodeorpartnumber)
        Me.PanelFirstSearchProperty.Controls.Add(Me.LblManufacturer)
        Me.PanelFirstSearchProperty.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFirstSearchProperty.Location = New System.Drawing.Point(0, 113)
        Me.PanelFirstSearchProperty.Name = "PanelFirstSearchProperty"
        Me.PanelFirstSearchProperty.Size = New System.Drawing.Size(487, 49)
        Me.PanelFirstSearchProperty.TabIndex = 196
        '
        'ComManufacturer
        '
        Me.ComManufacturer.CheckOnClick = True
        Me.ComManufacturer.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.ComManufacturer.DropDownHeight = 1
        Me.ComManufacturer.FormattingEnabled = True
        Me.ComManufacturer.IntegralHeight = False
        Me.ComManufacturer.Location = New System.Drawing.Point(10, 24)
        Me.ComManufacturer.Name = "ComManufacturer"
        Me.ComManufacturer.Size = New System.Drawing.Size(149, 21)
        Me.ComManufacturer.TabIndex = 194
        Me.ComManufacturer.ValueSeparator = ";"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.DGVSearchResults)
        Me.Panel3.Controls.Add(Me.GroupLine2)
        Me.Panel3.Controls.Add(Me.OK_Button)
        Me.Panel3.Controls.Add(Me.Cancel_Button)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 162)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(487, 299)
        Me.Panel3.TabIndex = 197
        '
        'DGVSearchResults
        '
        Me.DGVSearchResults.AccessibleName = "DGVSearchResults"
        Me.DGVSearchResults.AllowUserToAddRows = False
        Me.DGVSearchResults.AllowUserToDeleteRows = False
        Me.DGVSearchResults.AllowUserToResizeColumns = False
        Me.DGVSearchResults.AllowUserToResizeRows = False
        dataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DGVSearchResults.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1
        Me.DGVSearchResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGVSearchResults.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DGVSearchResults.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DGVSearchResults.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        dataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVSearchResults.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle2
        Me.DGVSearchResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVSearchResults.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ModelCodeID, Me.ModelCode, Me.BaseModel, Me.Description, Me.Manufacturer, Me.Length})
        dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        dataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGVSearchResults.DefaultCellStyle = dataGridViewCellStyle3
        Me.DGVSearchResults.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGVSearchResults.Location = New System.Drawing.Point(10, 21)
        Me.DGVSearchResults.MultiSelect = False
        Me.DGVSearchResults.Name = "DGVSearchResults"
        Me.DGVSearchResults.ReadOnly = True
        Me.DGVSearchResults.RowHeadersVisible = False
        Me.DGVSearchResults.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGVSearchResults.RowTemplate.Height = 25
        Me.DGVSearchResults.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGVSearchResults.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVSearchResults.ShowCellErrors = False
        Me.DGVSearchResults.ShowEditingIcon = False
        Me.DGVSearchResults.ShowRowErrors = False
        Me.DGVSearchResults.Size = New System.Drawing.Size(467, 231)
        Me.DGVSearchResults.TabIndex = 129
        '
        'ModelCodeID
        '
        Me.ModelCodeID.FillWeight = 120.0!
        Me.ModelCodeID.HeaderText = "ModelCode ID"
        Me.ModelCodeID.Name = "ModelCodeID"
        Me.ModelCodeID.ReadOnly = True
        Me.ModelCodeID.Visible = False
        Me.ModelCodeID.Width = 81
        '
        'ModelCode
        '
        Me.ModelCode.HeaderText = "Model Code"
        Me.ModelCode.Name = "ModelCode"
        Me.ModelCode.ReadOnly = True
        Me.ModelCode.Width = 82
        '
        'BaseModel
        '
        Me.BaseModel.HeaderText = "Model Family"
        Me.BaseModel.Name = "BaseModel"
        Me.BaseModel.ReadOnly = True
        Me.BaseModel.Width = 86
        '
        'Description
        '
        Me.Description.HeaderText = "Description"
        Me.Description.Name = "Description"
        Me.Description.ReadOnly = True
        Me.Description.Width = 85
        '
        'Manufacturer
        '
        Me.Manufacturer.HeaderText = "Manufacturer"
        Me.Manufacturer.Name = "Manufacturer"
        Me.Manufacturer.ReadOnly = True
        Me.Manufacturer.Width = 95
        '
        'Length
        '
        Me.Length.HeaderText = "Face to Face Length"
        Me.Length.Name = "Length"
        Me.Length.ReadOnly = True
        Me.Length.Width = 120
        '
        'PumpMotorAdaptor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(487, 461)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.PanelFirstSearchProperty)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(503, 500)
        Me.Name = "PumpMotorAdaptor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Pump/Motor Adaptor"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelFirstSearchProperty.ResumeLayout(False)
        Me.PanelFirstSearchProperty.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        CType(Me.DGVSearchResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents DGVSearchResults As SafeDataGridView
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtMotorShaftLength As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtPumpShaftLength As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtFacetoFaceLength As System.Windows.Forms.TextBox
    Friend WithEvents TxtFrameSize As System.Windows.Forms.TextBox
    Friend WithEvents TxtPumpMount As System.Windows.Forms.TextBox
    Friend WithEvents ModelCodeID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ModelCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BaseModel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Description As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Manufacturer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Length As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents rbLocalComponentData As System.Windows.Forms.RadioButton
    Friend WithEvents rbVESTOnlineData As System.Windows.Forms.RadioButton
    Friend WithEvents LblManufacturer As System.Windows.Forms.Label
    Friend WithEvents LblModelCodeorpartnumber As System.Windows.Forms.Label
    Friend WithEvents TxtModelCodeorpartnumber As System.Windows.Forms.TextBox
    Friend WithEvents ButtnClear As System.Windows.Forms.Button
    Friend WithEvents ButtSearch As System.Windows.Forms.Button
    Friend WithEvents ComManufacturer As HyDrawCAD_DataInterface.VESTCheckComboBox.CheckedComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PanelFirstSearchProperty As Panel
    Friend WithEvents Panel3 As Panel
End Class
