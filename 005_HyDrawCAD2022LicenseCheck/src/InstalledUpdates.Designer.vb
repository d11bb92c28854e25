<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class InstalledUpdates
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
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.DGVHistory = New System.Windows.Forms.DataGridView()
        Me.lblResultStatus = New System.Windows.Forms.Label()
        Me.PanelBtm = New System.Windows.Forms.Panel()
        Me.ColName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PanelTop.SuspendLayout()
        CType(Me.DGVHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBtm.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(252, 12)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 25)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.DGVHistory)
        Me.PanelTop.Controls.Add(Me.lblResultStatus)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Padding = New System.Windows.Forms.Padding(10, 10, 10, 0)
        Me.PanelTop.Size = New System.Drawing.Size(336, 170)
        Me.PanelTop.TabIndex = 15
        '
        'DGVHistory
        '
        Me.DGVHistory.AccessibleDescription = "Shows installed  version , SPs and Hotfixes of HCAD"
        Me.DGVHistory.AccessibleName = "DGVHistory"
        Me.DGVHistory.AllowUserToAddRows = False
        Me.DGVHistory.AllowUserToDeleteRows = False
        Me.DGVHistory.AllowUserToResizeColumns = False
        Me.DGVHistory.AllowUserToResizeRows = False
        Me.DGVHistory.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGVHistory.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DGVHistory.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DGVHistory.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVHistory.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.DGVHistory.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DGVHistory.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColName, Me.ColVersion, Me.ColDate})
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGVHistory.DefaultCellStyle = DataGridViewCellStyle6
        Me.DGVHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGVHistory.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGVHistory.Location = New System.Drawing.Point(10, 10)
        Me.DGVHistory.Name = "DGVHistory"
        Me.DGVHistory.ReadOnly = True
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVHistory.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.DGVHistory.RowHeadersVisible = False
        Me.DGVHistory.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DGVHistory.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVHistory.Size = New System.Drawing.Size(316, 160)
        Me.DGVHistory.TabIndex = 9
        '
        'lblResultStatus
        '
        Me.lblResultStatus.AccessibleName = "lblResultStatus"
        Me.lblResultStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblResultStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblResultStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResultStatus.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblResultStatus.Location = New System.Drawing.Point(10, 10)
        Me.lblResultStatus.Name = "lblResultStatus"
        Me.lblResultStatus.Size = New System.Drawing.Size(316, 160)
        Me.lblResultStatus.TabIndex = 131
        Me.lblResultStatus.Text = "No update installed for HyDraw CAD 2022."
        Me.lblResultStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblResultStatus.Visible = False
        '
        'PanelBtm
        '
        Me.PanelBtm.Controls.Add(Me.OK_Button)
        Me.PanelBtm.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBtm.Location = New System.Drawing.Point(0, 217)
        Me.PanelBtm.Name = "PanelBtm"
        Me.PanelBtm.Padding = New System.Windows.Forms.Padding(10, 14, 10, 10)
        Me.PanelBtm.Size = New System.Drawing.Size(336, 46)
        Me.PanelBtm.TabIndex = 16
        '
        'ColName
        '
        Me.ColName.HeaderText = "Name"
        Me.ColName.MinimumWidth = 41
        Me.ColName.Name = "ColName"
        Me.ColName.ReadOnly = True
        Me.ColName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ColVersion
        '
        Me.ColVersion.HeaderText = "Build Number"
        Me.ColVersion.MinimumWidth = 75
        Me.ColVersion.Name = "ColVersion"
        Me.ColVersion.ReadOnly = True
        Me.ColVersion.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ColDate
        '
        Me.ColDate.HeaderText = "Installation Date"
        Me.ColDate.MinimumWidth = 90
        Me.ColDate.Name = "ColDate"
        Me.ColDate.ReadOnly = True
        Me.ColDate.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColDate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'InstalledUpdates
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(336, 263)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBtm)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "InstalledUpdates"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Installed Updates"
        Me.PanelTop.ResumeLayout(False)
        CType(Me.DGVHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBtm.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents OK_Button As Button
    Friend WithEvents PanelTop As Panel
    Friend WithEvents DGVHistory As DataGridView
    Friend WithEvents PanelBtm As Panel
    Friend WithEvents lblResultStatus As Label
    Friend WithEvents ColName As DataGridViewTextBoxColumn
    Friend WithEvents ColVersion As DataGridViewTextBoxColumn
    Friend WithEvents ColDate As DataGridViewTextBoxColumn
End Class
