<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FSelectSymbol
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.ButInsert = New System.Windows.Forms.Button()
        Me.BOTTOMPanel = New System.Windows.Forms.Panel()
        Me.GroupLineModelCode = New HyDrawControls.GroupLine()
        Me.ListViewSymbol = New System.Windows.Forms.ListView()
        Me.PanelLinkedSymbols = New System.Windows.Forms.Panel()
        Me.BOTTOMPanel.SuspendLayout()
        Me.PanelLinkedSymbols.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButCancel
        '
        Me.ButCancel.AccessibleName = "ButCancel"
        Me.ButCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButCancel.Location = New System.Drawing.Point(446, 1)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButCancel.TabIndex = 13
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'ButInsert
        '
        Me.ButInsert.AccessibleName = "ButInsert"
        Me.ButInsert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButInsert.Enabled = False
        Me.ButInsert.Location = New System.Drawing.Point(366, 1)
        Me.ButInsert.Name = "ButInsert"
        Me.ButInsert.Size = New System.Drawing.Size(75, 25)
        Me.ButInsert.TabIndex = 14
        Me.ButInsert.Text = "Insert"
        Me.ButInsert.UseVisualStyleBackColor = True
        '
        'BOTTOMPanel
        '
        Me.BOTTOMPanel.AccessibleName = "BOTTOMPanel"
        Me.BOTTOMPanel.Controls.Add(Me.ButInsert)
        Me.BOTTOMPanel.Controls.Add(Me.ButCancel)
        Me.BOTTOMPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BOTTOMPanel.Location = New System.Drawing.Point(0, 229)
        Me.BOTTOMPanel.Name = "BOTTOMPanel"
        Me.BOTTOMPanel.Size = New System.Drawing.Size(530, 35)
        Me.BOTTOMPanel.TabIndex = 17
        '
        'GroupLineModelCode
        '
        Me.GroupLineModelCode.AccessibleName = "GroupLineModelCode"
        Me.GroupLineModelCode.Caption = "Linked symbols for model code:  "
        Me.GroupLineModelCode.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLineModelCode.Location = New System.Drawing.Point(7, 5)
        Me.GroupLineModelCode.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLineModelCode.Name = "GroupLineModelCode"
        Me.GroupLineModelCode.Size = New System.Drawing.Size(159, 26)
        Me.GroupLineModelCode.TabIndex = 129
        Me.GroupLineModelCode.TabStop = False
        Me.GroupLineModelCode.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'ListViewSymbol
        '
        Me.ListViewSymbol.AccessibleName = "ListViewSymbol"
        Me.ListViewSymbol.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewSymbol.HideSelection = False
        Me.ListViewSymbol.Location = New System.Drawing.Point(10, 26)
        Me.ListViewSymbol.MultiSelect = False
        Me.ListViewSymbol.Name = "ListViewSymbol"
        Me.ListViewSymbol.Size = New System.Drawing.Size(510, 191)
        Me.ListViewSymbol.TabIndex = 130
        Me.ListViewSymbol.UseCompatibleStateImageBehavior = False
        '
        'PanelLinkedSymbols
        '
        Me.PanelLinkedSymbols.AccessibleName = "PanelLinkedSymbols"
        Me.PanelLinkedSymbols.Controls.Add(Me.ListViewSymbol)
        Me.PanelLinkedSymbols.Controls.Add(Me.GroupLineModelCode)
        Me.PanelLinkedSymbols.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelLinkedSymbols.Location = New System.Drawing.Point(0, 0)
        Me.PanelLinkedSymbols.Name = "PanelLinkedSymbols"
        Me.PanelLinkedSymbols.Size = New System.Drawing.Size(530, 229)
        Me.PanelLinkedSymbols.TabIndex = 18
        '
        'FSelectSymbol
        '
        Me.AcceptButton = Me.ButInsert
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButCancel
        Me.ClientSize = New System.Drawing.Size(530, 264)
        Me.Controls.Add(Me.PanelLinkedSymbols)
        Me.Controls.Add(Me.BOTTOMPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FSelectSymbol"
        Me.ShowIcon = False
        Me.Text = "Linked Symbols"
        Me.BOTTOMPanel.ResumeLayout(False)
        Me.PanelLinkedSymbols.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents ButInsert As System.Windows.Forms.Button
    Friend WithEvents BOTTOMPanel As System.Windows.Forms.Panel
    Friend WithEvents GroupLineModelCode As HyDrawControls.GroupLine
    Friend WithEvents ListViewSymbol As System.Windows.Forms.ListView
    Friend WithEvents PanelLinkedSymbols As Panel
End Class
