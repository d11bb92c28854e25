<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseOptionsHyDraw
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
        Me.FrameLicenseType = New System.Windows.Forms.Panel()
        Me.RbnCloudLicense = New System.Windows.Forms.RadioButton()
        Me.LblCloudDescription = New System.Windows.Forms.Label()
        Me.lblNetworkCloudCLSID = New System.Windows.Forms.Label()
        Me.txtNetworkCloudCLSID = New System.Windows.Forms.TextBox()
        Me.RbnLicNetworkLocal = New System.Windows.Forms.RadioButton()
        Me.LblStatusExtra = New System.Windows.Forms.Label()
        Me.LblStatus = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LblDescription = New System.Windows.Forms.Label()
        Me.txtPortNumber = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblMultiUser = New System.Windows.Forms.Label()
        Me.LblSingleUser = New System.Windows.Forms.Label()
        Me.LblTrial = New System.Windows.Forms.Label()
        Me.RbtnTrial = New System.Windows.Forms.RadioButton()
        Me.rbtnNetworkLocal = New System.Windows.Forms.RadioButton()
        Me.rbtnStandAlone = New System.Windows.Forms.RadioButton()
        Me.lblServerid = New System.Windows.Forms.Label()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.LblPortNumber = New System.Windows.Forms.Label()
        Me.BtnCloseServer = New System.Windows.Forms.Button()
        Me.TxtServerName = New System.Windows.Forms.TextBox()
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.FrameLicenseType.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FrameLicenseType
        '
        Me.FrameLicenseType.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.FrameLicenseType.Controls.Add(Me.RbnCloudLicense)
        Me.FrameLicenseType.Controls.Add(Me.LblCloudDescription)
        Me.FrameLicenseType.Controls.Add(Me.lblNetworkCloudCLSID)
        Me.FrameLicenseType.Controls.Add(Me.txtNetworkCloudCLSID)
        Me.FrameLicenseType.Controls.Add(Me.RbnLicNetworkLocal)
        Me.FrameLicenseType.Controls.Add(Me.LblStatusExtra)
        Me.FrameLicenseType.Controls.Add(Me.LblStatus)
        Me.FrameLicenseType.Controls.Add(Me.Panel2)
        Me.FrameLicenseType.Controls.Add(Me.LblDescription)
        Me.FrameLicenseType.Controls.Add(Me.txtPortNumber)
        Me.FrameLicenseType.Controls.Add(Me.Label1)
        Me.FrameLicenseType.Controls.Add(Me.Panel1)
        Me.FrameLicenseType.Controls.Add(Me.lblServerid)
        Me.FrameLicenseType.Controls.Add(Me.btnApply)
        Me.FrameLicenseType.Controls.Add(Me.LblPortNumber)
        Me.FrameLicenseType.Controls.Add(Me.BtnCloseServer)
        Me.FrameLicenseType.Controls.Add(Me.TxtServerName)
        Me.FrameLicenseType.Location = New System.Drawing.Point(2, 0)
        Me.FrameLicenseType.Name = "FrameLicenseType"
        Me.FrameLicenseType.Size = New System.Drawing.Size(338, 320)
        Me.FrameLicenseType.TabIndex = 4
        '
        'RbnCloudLicense
        '
        Me.RbnCloudLicense.AutoSize = True
        Me.RbnCloudLicense.Location = New System.Drawing.Point(10, 209)
        Me.RbnCloudLicense.Name = "RbnCloudLicense"
        Me.RbnCloudLicense.Size = New System.Drawing.Size(92, 17)
        Me.RbnCloudLicense.TabIndex = 98
        Me.RbnCloudLicense.TabStop = True
        Me.RbnCloudLicense.Text = "Cloud License"
        Me.RbnCloudLicense.UseVisualStyleBackColor = True
        '
        'LblCloudDescription
        '
        Me.LblCloudDescription.AutoSize = True
        Me.LblCloudDescription.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.LblCloudDescription.Location = New System.Drawing.Point(25, 228)
        Me.LblCloudDescription.Name = "LblCloudDescription"
        Me.LblCloudDescription.Size = New System.Drawing.Size(39, 13)
        Me.LblCloudDescription.TabIndex = 97
        Me.LblCloudDescription.Text = "Label6"
        '
        'lblNetworkCloudCLSID
        '
        Me.lblNetworkCloudCLSID.AccessibleName = "lblServerid"
        Me.lblNetworkCloudCLSID.AutoSize = True
        Me.lblNetworkCloudCLSID.Location = New System.Drawing.Point(26, 244)
        Me.lblNetworkCloudCLSID.Name = "lblNetworkCloudCLSID"
        Me.lblNetworkCloudCLSID.Size = New System.Drawing.Size(125, 13)
        Me.lblNetworkCloudCLSID.TabIndex = 95
        Me.lblNetworkCloudCLSID.Text = "Server Name/IP Address"
        '
        'txtNetworkCloudCLSID
        '
        Me.txtNetworkCloudCLSID.AccessibleName = "TxtServerName"
        Me.txtNetworkCloudCLSID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNetworkCloudCLSID.Location = New System.Drawing.Point(28, 262)
        Me.txtNetworkCloudCLSID.MaxLength = 50
        Me.txtNetworkCloudCLSID.Name = "txtNetworkCloudCLSID"
        Me.txtNetworkCloudCLSID.Size = New System.Drawing.Size(304, 20)
        Me.txtNetworkCloudCLSID.TabIndex = 93
        '
        'RbnLicNetworkLocal
        '
        Me.RbnLicNetworkLocal.AutoSize = True
        Me.RbnLicNetworkLocal.Location = New System.Drawing.Point(10, 128)
        Me.RbnLicNetworkLocal.Name = "RbnLicNetworkLocal"
        Me.RbnLicNetworkLocal.Size = New System.Drawing.Size(105, 17)
        Me.RbnLicNetworkLocal.TabIndex = 92
        Me.RbnLicNetworkLocal.TabStop = True
        Me.RbnLicNetworkLocal.Text = "Network License"
        Me.RbnLicNetworkLocal.UseVisualStyleBackColor = True
        '
        'LblStatusExtra
        '
        Me.LblStatusExtra.AutoSize = True
        Me.LblStatusExtra.Location = New System.Drawing.Point(271, 132)
        Me.LblStatusExtra.Name = "LblStatusExtra"
        Me.LblStatusExtra.Size = New System.Drawing.Size(39, 13)
        Me.LblStatusExtra.TabIndex = 91
        Me.LblStatusExtra.Text = "Label9"
        Me.LblStatusExtra.Visible = False
        '
        'LblStatus
        '
        Me.LblStatus.AutoSize = True
        Me.LblStatus.Location = New System.Drawing.Point(222, 128)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(39, 13)
        Me.LblStatus.TabIndex = 90
        Me.LblStatus.Text = "Label7"
        Me.LblStatus.Visible = False
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Location = New System.Drawing.Point(10, 117)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(322, 3)
        Me.Panel2.TabIndex = 89
        '
        'LblDescription
        '
        Me.LblDescription.AutoSize = True
        Me.LblDescription.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.LblDescription.Location = New System.Drawing.Point(25, 147)
        Me.LblDescription.Name = "LblDescription"
        Me.LblDescription.Size = New System.Drawing.Size(39, 13)
        Me.LblDescription.TabIndex = 88
        Me.LblDescription.Text = "Label6"
        '
        'txtPortNumber
        '
        Me.txtPortNumber.AccessibleName = "txtPortNumber"
        Me.txtPortNumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPortNumber.Location = New System.Drawing.Point(251, 181)
        Me.txtPortNumber.Name = "txtPortNumber"
        Me.txtPortNumber.Size = New System.Drawing.Size(81, 20)
        Me.txtPortNumber.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(333, 24)
        Me.Label1.TabIndex = 87
        Me.Label1.Text = "Let's Get Started"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LblMultiUser)
        Me.Panel1.Controls.Add(Me.LblSingleUser)
        Me.Panel1.Controls.Add(Me.LblTrial)
        Me.Panel1.Controls.Add(Me.RbtnTrial)
        Me.Panel1.Controls.Add(Me.rbtnNetworkLocal)
        Me.Panel1.Controls.Add(Me.rbtnStandAlone)
        Me.Panel1.Location = New System.Drawing.Point(0, 33)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(335, 75)
        Me.Panel1.TabIndex = 81
        '
        'LblMultiUser
        '
        Me.LblMultiUser.BackColor = System.Drawing.SystemColors.Highlight
        Me.LblMultiUser.Location = New System.Drawing.Point(224, 68)
        Me.LblMultiUser.Name = "LblMultiUser"
        Me.LblMultiUser.Size = New System.Drawing.Size(85, 3)
        Me.LblMultiUser.TabIndex = 90
        Me.LblMultiUser.Visible = False
        '
        'LblSingleUser
        '
        Me.LblSingleUser.BackColor = System.Drawing.SystemColors.Highlight
        Me.LblSingleUser.Location = New System.Drawing.Point(129, 68)
        Me.LblSingleUser.Name = "LblSingleUser"
        Me.LblSingleUser.Size = New System.Drawing.Size(85, 3)
        Me.LblSingleUser.TabIndex = 89
        Me.LblSingleUser.Visible = False
        '
        'LblTrial
        '
        Me.LblTrial.BackColor = System.Drawing.SystemColors.Highlight
        Me.LblTrial.Location = New System.Drawing.Point(35, 68)
        Me.LblTrial.Name = "LblTrial"
        Me.LblTrial.Size = New System.Drawing.Size(85, 3)
        Me.LblTrial.TabIndex = 88
        Me.LblTrial.Visible = False
        '
        'RbtnTrial
        '
        Me.RbtnTrial.AccessibleName = "RbtnTrial"
        Me.RbtnTrial.Appearance = System.Windows.Forms.Appearance.Button
        Me.RbtnTrial.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.RbtnTrial.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.RbtnTrial.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.RbtnTrial.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.RbtnTrial.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RbtnTrial.Image = My.Resources.Resources.Trial
        Me.RbtnTrial.Location = New System.Drawing.Point(35, 11)
        Me.RbtnTrial.Name = "RbtnTrial"
        Me.RbtnTrial.Size = New System.Drawing.Size(85, 60)
        Me.RbtnTrial.TabIndex = 1
        Me.RbtnTrial.Text = "Trial"
        Me.RbtnTrial.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RbtnTrial.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.RbtnTrial.UseVisualStyleBackColor = False
        '
        'rbtnNetworkLocal
        '
        Me.rbtnNetworkLocal.AccessibleName = "rbtnNetworkLocal"
        Me.rbtnNetworkLocal.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbtnNetworkLocal.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.rbtnNetworkLocal.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.rbtnNetworkLocal.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.rbtnNetworkLocal.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.rbtnNetworkLocal.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbtnNetworkLocal.Image = My.Resources.Resources.Multiuser
        Me.rbtnNetworkLocal.Location = New System.Drawing.Point(225, 11)
        Me.rbtnNetworkLocal.Name = "rbtnNetworkLocal"
        Me.rbtnNetworkLocal.Size = New System.Drawing.Size(85, 60)
        Me.rbtnNetworkLocal.TabIndex = 3
        Me.rbtnNetworkLocal.Text = "Multi-User"
        Me.rbtnNetworkLocal.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.rbtnNetworkLocal.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.rbtnNetworkLocal.UseVisualStyleBackColor = False
        '
        'rbtnStandAlone
        '
        Me.rbtnStandAlone.AccessibleName = "rbtnStandAlone"
        Me.rbtnStandAlone.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbtnStandAlone.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.rbtnStandAlone.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.rbtnStandAlone.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.rbtnStandAlone.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.rbtnStandAlone.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbtnStandAlone.Image = My.Resources.Resources.Singleuser
        Me.rbtnStandAlone.Location = New System.Drawing.Point(130, 11)
        Me.rbtnStandAlone.Name = "rbtnStandAlone"
        Me.rbtnStandAlone.Size = New System.Drawing.Size(85, 60)
        Me.rbtnStandAlone.TabIndex = 2
        Me.rbtnStandAlone.Text = "Single-User"
        Me.rbtnStandAlone.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.rbtnStandAlone.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.rbtnStandAlone.UseVisualStyleBackColor = False
        '
        'lblServerid
        '
        Me.lblServerid.AccessibleName = "lblServerid"
        Me.lblServerid.AutoSize = True
        Me.lblServerid.Location = New System.Drawing.Point(26, 163)
        Me.lblServerid.Name = "lblServerid"
        Me.lblServerid.Size = New System.Drawing.Size(125, 13)
        Me.lblServerid.TabIndex = 6
        Me.lblServerid.Text = "Server Name/IP Address"
        '
        'btnApply
        '
        Me.btnApply.AccessibleName = "btnApply"
        Me.btnApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnApply.Location = New System.Drawing.Point(174, 286)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 25)
        Me.btnApply.TabIndex = 6
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'LblPortNumber
        '
        Me.LblPortNumber.AccessibleName = "LblPortNumber"
        Me.LblPortNumber.AutoSize = True
        Me.LblPortNumber.Location = New System.Drawing.Point(248, 163)
        Me.LblPortNumber.Name = "LblPortNumber"
        Me.LblPortNumber.Size = New System.Drawing.Size(66, 13)
        Me.LblPortNumber.TabIndex = 9
        Me.LblPortNumber.Text = "Port Number"
        '
        'BtnCloseServer
        '
        Me.BtnCloseServer.AccessibleName = "BtnCloseServer"
        Me.BtnCloseServer.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnCloseServer.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCloseServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCloseServer.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCloseServer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCloseServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCloseServer.Location = New System.Drawing.Point(254, 286)
        Me.BtnCloseServer.Name = "BtnCloseServer"
        Me.BtnCloseServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnCloseServer.Size = New System.Drawing.Size(75, 25)
        Me.BtnCloseServer.TabIndex = 7
        Me.BtnCloseServer.Text = "Exit"
        Me.BtnCloseServer.UseVisualStyleBackColor = True
        '
        'TxtServerName
        '
        Me.TxtServerName.AccessibleName = "TxtServerName"
        Me.TxtServerName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtServerName.Location = New System.Drawing.Point(28, 181)
        Me.TxtServerName.MaxLength = 50
        Me.TxtServerName.Name = "TxtServerName"
        Me.TxtServerName.Size = New System.Drawing.Size(216, 20)
        Me.TxtServerName.TabIndex = 4
        '
        'CommonDialog1Open
        '
        Me.CommonDialog1Open.FileName = "OpenFileDialog1"
        '
        'LicenseOptionsHyDraw
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(347, 325)
        Me.Controls.Add(Me.FrameLicenseType)
        Me.DataBindings.Add(New System.Windows.Forms.Binding("Location", My.MySettings.Default, "LicenseOptionLocation", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = My.MySettings.Default.LicenseOptionLocation
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(363, 208)
        Me.Name = "LicenseOptionsHyDraw"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Change License Type"
        Me.FrameLicenseType.ResumeLayout(False)
        Me.FrameLicenseType.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FrameLicenseType As System.Windows.Forms.Panel
    Public WithEvents BtnCloseServer As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rbtnStandAlone As System.Windows.Forms.RadioButton
    Friend WithEvents txtPortNumber As System.Windows.Forms.TextBox
    Friend WithEvents LblPortNumber As System.Windows.Forms.Label
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents TxtServerName As System.Windows.Forms.TextBox
    Friend WithEvents lblServerid As System.Windows.Forms.Label
    Friend WithEvents CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Friend WithEvents rbtnNetworkLocal As System.Windows.Forms.RadioButton
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents RbtnTrial As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LblTrial As System.Windows.Forms.Label
    Friend WithEvents LblMultiUser As System.Windows.Forms.Label
    Friend WithEvents LblSingleUser As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LblDescription As System.Windows.Forms.Label
    Friend WithEvents LblStatusExtra As System.Windows.Forms.Label
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents RbnLicNetworkLocal As System.Windows.Forms.RadioButton
    Friend WithEvents RbnCloudLicense As System.Windows.Forms.RadioButton
    Friend WithEvents LblCloudDescription As System.Windows.Forms.Label
    Friend WithEvents lblNetworkCloudCLSID As System.Windows.Forms.Label
    Friend WithEvents txtNetworkCloudCLSID As System.Windows.Forms.TextBox
End Class
