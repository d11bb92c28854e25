<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FManageAccessories
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.PanelProps = New System.Windows.Forms.Panel()
        Me.PanelModelData = New System.Windows.Forms.Panel()
        Me.EditModelproperties = New HyDrawSystem.Editproperties()
        Me.EditDocuments = New HyDrawSystem.Editproperties()
        Me.EditCADFiles = New HyDrawSystem.Editproperties()
        Me.PanelItemID = New System.Windows.Forms.Panel()
        Me.TxtItemID = New System.Windows.Forms.TextBox()
        Me.LblItemID = New System.Windows.Forms.Label()
        Me.PanelAllAccessories = New System.Windows.Forms.Panel()
        Me.DGVItem = New System.Windows.Forms.DataGridView()
        Me.ItemID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ModelCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.BtnFetch = New System.Windows.Forms.Button()
        Me.BtnAddNew = New System.Windows.Forms.Button()
        Me.BtnDelete = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelProps.SuspendLayout()
        Me.PanelModelData.SuspendLayout()
        Me.PanelItemID.SuspendLayout()
        Me.PanelAllAccessories.SuspendLayout()
        CType(Me.DGVItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelProps
        '
        Me.PanelProps.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelProps.Controls.Add(Me.PanelModelData)
        Me.PanelProps.Controls.Add(Me.PanelItemID)
        Me.PanelProps.Location = New System.Drawing.Point(252, 8)
        Me.PanelProps.Name = "PanelProps"
        Me.PanelProps.Size = New System.Drawing.Size(316, 359)
        Me.PanelProps.TabIndex = 0
        '
        'PanelModelData
        '
        Me.PanelModelData.Controls.Add(Me.EditModelproperties)
        Me.PanelModelData.Controls.Add(Me.EditDocuments)
        Me.PanelModelData.Controls.Add(Me.EditCADFiles)
        Me.PanelModelData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelModelData.Location = New System.Drawing.Point(0, 33)
        Me.PanelModelData.Name = "PanelModelData"
        Me.PanelModelData.Size = New System.Drawing.Size(316, 326)
        Me.PanelModelData.TabIndex = 0
        '
        'EditModelproperties
        '
        Me.EditModelproperties.BackColor = System.Drawing.SystemColors.Control
        Me.EditModelproperties.Caption = "Model Data"
        Me.EditModelproperties.CaptionFontBold = True
        Me.EditModelproperties.DeleteButtonEnabled = True
        Me.EditModelproperties.DeleteButtonVisible = False
        Me.EditModelproperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EditModelproperties.ExpandCollapseButtonVisible = False
        Me.EditModelproperties.FetchButtonEnabled = True
        Me.EditModelproperties.FetchButtonVisible = False
        Me.EditModelproperties.IncludeinPartListVisible = False
        Me.EditModelproperties.InitialColumnWidth = 100
        Me.EditModelproperties.Location = New System.Drawing.Point(0, 0)
        Me.EditModelproperties.Name = "EditModelproperties"
        Me.EditModelproperties.NewButtonVisible = False
        Me.EditModelproperties.NoteButtonVisible = False
        Me.EditModelproperties.PropertyVisible = False
        Me.EditModelproperties.SaveButtonVisible = False
        Me.EditModelproperties.SelectedObject = Nothing
        Me.EditModelproperties.SelectedObjects = New Object(-1) {}
        Me.EditModelproperties.Size = New System.Drawing.Size(316, 254)
        Me.EditModelproperties.TabIndex = 0
        '
        'EditDocuments
        '
        Me.EditDocuments.BackColor = System.Drawing.SystemColors.Control
        Me.EditDocuments.Caption = "Documents"
        Me.EditDocuments.CaptionFontBold = True
        Me.EditDocuments.DeleteButtonEnabled = True
        Me.EditDocuments.DeleteButtonVisible = True
        Me.EditDocuments.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.EditDocuments.ExpandCollapseButtonVisible = False
        Me.EditDocuments.FetchButtonEnabled = True
        Me.EditDocuments.FetchButtonVisible = True
        Me.EditDocuments.IncludeinPartListVisible = False
        Me.EditDocuments.InitialColumnWidth = 100
        Me.EditDocuments.Location = New System.Drawing.Point(0, 254)
        Me.EditDocuments.MaximumSize = New System.Drawing.Size(0, 125)
        Me.EditDocuments.Name = "EditDocuments"
        Me.EditDocuments.NewButtonVisible = False
        Me.EditDocuments.NoteButtonVisible = False
        Me.EditDocuments.PropertyVisible = False
        Me.EditDocuments.SaveButtonVisible = False
        Me.EditDocuments.SelectedObject = Nothing
        Me.EditDocuments.SelectedObjects = New Object(-1) {}
        Me.EditDocuments.Size = New System.Drawing.Size(316, 36)
        Me.EditDocuments.TabIndex = 1
        '
        'EditCADFiles
        '
        Me.EditCADFiles.BackColor = System.Drawing.SystemColors.Control
        Me.EditCADFiles.Caption = "CAD Files"
        Me.EditCADFiles.CaptionFontBold = True
        Me.EditCADFiles.DeleteButtonEnabled = True
        Me.EditCADFiles.DeleteButtonVisible = True
        Me.EditCADFiles.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.EditCADFiles.ExpandCollapseButtonVisible = False
        Me.EditCADFiles.FetchButtonEnabled = True
        Me.EditCADFiles.FetchButtonVisible = True
        Me.EditCADFiles.IncludeinPartListVisible = False
        Me.EditCADFiles.InitialColumnWidth = 100
        Me.EditCADFiles.Location = New System.Drawing.Point(0, 290)
        Me.EditCADFiles.MaximumSize = New System.Drawing.Size(0, 125)
        Me.EditCADFiles.Name = "EditCADFiles"
        Me.EditCADFiles.NewButtonVisible = False
        Me.EditCADFiles.NoteButtonVisible = False
        Me.EditCADFiles.PropertyVisible = False
        Me.EditCADFiles.SaveButtonVisible = False
        Me.EditCADFiles.SelectedObject = Nothing
        Me.EditCADFiles.SelectedObjects = New Object(-1) {}
        Me.EditCADFiles.Size = New System.Drawing.Size(316, 36)
        Me.EditCADFiles.TabIndex = 2
        '
        'PanelItemID
        '
        Me.PanelItemID.Controls.Add(Me.TxtItemID)
        Me.PanelItemID.Controls.Add(Me.LblItemID)
        Me.PanelItemID.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelItemID.Location = New System.Drawing.Point(0, 0)
        Me.PanelItemID.Name = "PanelItemID"
        Me.PanelItemID.Size = New System.Drawing.Size(316, 33)
        Me.PanelItemID.TabIndex = 1
        '
        'TxtItemID
        '
        Me.TxtItemID.Location = New System.Drawing.Point(66, 2)
        Me.TxtItemID.Name = "TxtItemID"
        Me.TxtItemID.Size = New System.Drawing.Size(74, 20)
        Me.TxtItemID.TabIndex = 1
        '
        'LblItemID
        '
        Me.LblItemID.AutoSize = True
        Me.LblItemID.Location = New System.Drawing.Point(8, 5)
        Me.LblItemID.Name = "LblItemID"
        Me.LblItemID.Size = New System.Drawing.Size(41, 13)
        Me.LblItemID.TabIndex = 0
        Me.LblItemID.Text = "Item ID"
        '
        'PanelAllAccessories
        '
        Me.PanelAllAccessories.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PanelAllAccessories.Controls.Add(Me.DGVItem)
        Me.PanelAllAccessories.Location = New System.Drawing.Point(10, 10)
        Me.PanelAllAccessories.Name = "PanelAllAccessories"
        Me.PanelAllAccessories.Size = New System.Drawing.Size(235, 323)
        Me.PanelAllAccessories.TabIndex = 1
        '
        'DGVItem
        '
        Me.DGVItem.AllowUserToAddRows = False
        Me.DGVItem.AllowUserToDeleteRows = False
        Me.DGVItem.AllowUserToResizeColumns = False
        Me.DGVItem.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DGVItem.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DGVItem.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGVItem.BackgroundColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVItem.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DGVItem.ColumnHeadersHeight = 30
        Me.DGVItem.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ItemID, Me.ModelCode})
        Me.DGVItem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGVItem.Location = New System.Drawing.Point(0, 0)
        Me.DGVItem.MultiSelect = False
        Me.DGVItem.Name = "DGVItem"
        Me.DGVItem.ReadOnly = True
        Me.DGVItem.RowHeadersVisible = False
        Me.DGVItem.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVItem.Size = New System.Drawing.Size(235, 323)
        Me.DGVItem.TabIndex = 0
        '
        'ItemID
        '
        Me.ItemID.FillWeight = 76.14214!
        Me.ItemID.HeaderText = "Item ID"
        Me.ItemID.Name = "ItemID"
        Me.ItemID.ReadOnly = True
        '
        'ModelCode
        '
        Me.ModelCode.FillWeight = 123.8579!
        Me.ModelCode.HeaderText = "Model Code"
        Me.ModelCode.Name = "ModelCode"
        Me.ModelCode.ReadOnly = True
        '
        'BtnOk
        '
        Me.BtnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnOk.Location = New System.Drawing.Point(414, 380)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(75, 25)
        Me.BtnOk.TabIndex = 5
        Me.BtnOk.Text = "OK"
        Me.BtnOk.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(494, 380)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 25)
        Me.BtnCancel.TabIndex = 6
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnFetch
        '
        Me.BtnFetch.AccessibleName = "BtnFetch"
        Me.BtnFetch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnFetch.Image = Global.HyDrawCAD_PropertyManager.My.Resources.Resources.FetchFromLibrary___Copy
        Me.BtnFetch.Location = New System.Drawing.Point(221, 339)
        Me.BtnFetch.Name = "BtnFetch"
        Me.BtnFetch.Size = New System.Drawing.Size(25, 25)
        Me.BtnFetch.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.BtnFetch, "Select from library")
        Me.BtnFetch.UseVisualStyleBackColor = True
        '
        'BtnAddNew
        '
        Me.BtnAddNew.AccessibleName = "BtnAddNew"
        Me.BtnAddNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnAddNew.Image = Global.HyDrawCAD_PropertyManager.My.Resources.Resources.New_copy
        Me.BtnAddNew.Location = New System.Drawing.Point(191, 339)
        Me.BtnAddNew.Name = "BtnAddNew"
        Me.BtnAddNew.Size = New System.Drawing.Size(25, 25)
        Me.BtnAddNew.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.BtnAddNew, "Add new")
        Me.BtnAddNew.UseVisualStyleBackColor = True
        '
        'BtnDelete
        '
        Me.BtnDelete.AccessibleName = "BtnDelete"
        Me.BtnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnDelete.Enabled = False
        Me.BtnDelete.Image = Global.HyDrawCAD_PropertyManager.My.Resources.Resources.Delete_copy
        Me.BtnDelete.Location = New System.Drawing.Point(161, 339)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(25, 25)
        Me.BtnDelete.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.BtnDelete, "Delete selected item")
        Me.BtnDelete.UseVisualStyleBackColor = True
        '
        'FManageAccessories
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(578, 414)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.BtnFetch)
        Me.Controls.Add(Me.BtnAddNew)
        Me.Controls.Add(Me.BtnDelete)
        Me.Controls.Add(Me.PanelAllAccessories)
        Me.Controls.Add(Me.PanelProps)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(594, 453)
        Me.Name = "FManageAccessories"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit Accessories"
        Me.PanelProps.ResumeLayout(False)
        Me.PanelModelData.ResumeLayout(False)
        Me.PanelItemID.ResumeLayout(False)
        Me.PanelItemID.PerformLayout()
        Me.PanelAllAccessories.ResumeLayout(False)
        CType(Me.DGVItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelProps As System.Windows.Forms.Panel
    Friend WithEvents PanelAllAccessories As System.Windows.Forms.Panel
    Friend WithEvents DGVItem As System.Windows.Forms.DataGridView
    Friend WithEvents PanelModelData As System.Windows.Forms.Panel
    Friend WithEvents PanelItemID As System.Windows.Forms.Panel
    Friend WithEvents EditModelproperties As HyDrawSystem.Editproperties
    Friend WithEvents TxtItemID As System.Windows.Forms.TextBox
    Friend WithEvents LblItemID As System.Windows.Forms.Label
    Friend WithEvents BtnDelete As System.Windows.Forms.Button
    Friend WithEvents BtnAddNew As System.Windows.Forms.Button
    Friend WithEvents BtnFetch As System.Windows.Forms.Button
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents EditDocuments As HyDrawSystem.Editproperties
    Friend WithEvents EditCADFiles As HyDrawSystem.Editproperties
    Friend WithEvents ItemID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ModelCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
