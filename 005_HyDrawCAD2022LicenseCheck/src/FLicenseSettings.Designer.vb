Partial Class FLicenseSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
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
        Me.components = New System.ComponentModel.Container()
        Me.LabelServerIPAddress = New System.Windows.Forms.Label()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.TxtPortOrExpDate = New System.Windows.Forms.TextBox()
        Me.LblPortOrExpDate = New System.Windows.Forms.Label()
        Me.BtnChangeLicense = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.BtnVerHistory = New System.Windows.Forms.Button()
        Me.PanelLine = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblRights = New System.Windows.Forms.Label()
        Me.BtnLicenseAgreement = New System.Windows.Forms.Button()
        Me.PnlServerDetails = New System.Windows.Forms.Panel()
        Me.PnlPortName = New System.Windows.Forms.Panel()
        Me.PnlServerName = New System.Windows.Forms.Panel()
        Me.cmdReturnLicenseSA = New System.Windows.Forms.Button()
        Me.PnlBorrowLic = New System.Windows.Forms.Panel()
        Me.lblBorrowAllow = New System.Windows.Forms.Label()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.cmdGetBorrow = New System.Windows.Forms.Button()
        Me.DateTimePickerBorrow = New System.Windows.Forms.DateTimePicker()
        Me.LblBorrow = New System.Windows.Forms.Label()
        Me.TxtLicenseStatus = New System.Windows.Forms.TextBox()
        Me.TxtLicenseType = New System.Windows.Forms.TextBox()
        Me.LblLicenseStatus = New System.Windows.Forms.Label()
        Me.LblLicenseType = New System.Windows.Forms.Label()
        Me.TxtBuildNumber = New System.Windows.Forms.TextBox()
        Me.TxtProductName = New System.Windows.Forms.TextBox()
        Me.LblBuildNumber = New System.Windows.Forms.Label()
        Me.LblProductName = New System.Windows.Forms.Label()
        Me.PanelCount = New System.Windows.Forms.Panel()
        Me.TxtLicenseInUse = New System.Windows.Forms.TextBox()
        Me.TxtTotalLicense = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelTop.SuspendLayout()
        Me.PanelLine.SuspendLayout()
        Me.PnlServerDetails.SuspendLayout()
        Me.PnlPortName.SuspendLayout()
        Me.PnlServerName.SuspendLayout()
        Me.PnlBorrowLic.SuspendLayout()
        Me.PanelCount.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelServerIPAddress
        '
        Me.LabelServerIPAddress.AccessibleName = "LabelServerIPAddress"
        Me.LabelServerIPAddress.AutoSize = True
        Me.LabelServerIPAddress.Location = New System.Drawing.Point(4, 2)
        Me.LabelServerIPAddress.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelServerIPAddress.Name = "LabelServerIPAddress"
        Me.LabelServerIPAddress.Size = New System.Drawing.Size(123, 13)
        Me.LabelServerIPAddress.TabIndex = 4
        Me.LabelServerIPAddress.Text = "Server Name IP Address"
        '
        'txtServerName
        '
        Me.txtServerName.AccessibleName = "txtSAServer"
        Me.txtServerName.BackColor = System.Drawing.SystemColors.Control
        Me.txtServerName.HideSelection = False
        Me.txtServerName.Location = New System.Drawing.Point(6, 18)
        Me.txtServerName.Margin = New System.Windows.Forms.Padding(2)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.ReadOnly = True
        Me.txtServerName.Size = New System.Drawing.Size(215, 20)
        Me.txtServerName.TabIndex = 5
        Me.txtServerName.TabStop = False
        '
        'TxtPortOrExpDate
        '
        Me.TxtPortOrExpDate.AccessibleName = "TxtPortOrExpDate"
        Me.TxtPortOrExpDate.BackColor = System.Drawing.SystemColors.Control
        Me.TxtPortOrExpDate.HideSelection = False
        Me.TxtPortOrExpDate.Location = New System.Drawing.Point(6, 18)
        Me.TxtPortOrExpDate.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtPortOrExpDate.MaxLength = 8
        Me.TxtPortOrExpDate.Name = "TxtPortOrExpDate"
        Me.TxtPortOrExpDate.ReadOnly = True
        Me.TxtPortOrExpDate.Size = New System.Drawing.Size(108, 20)
        Me.TxtPortOrExpDate.TabIndex = 6
        Me.TxtPortOrExpDate.TabStop = False
        '
        'LblPortOrExpDate
        '
        Me.LblPortOrExpDate.AutoSize = True
        Me.LblPortOrExpDate.Location = New System.Drawing.Point(3, 2)
        Me.LblPortOrExpDate.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblPortOrExpDate.Name = "LblPortOrExpDate"
        Me.LblPortOrExpDate.Size = New System.Drawing.Size(57, 13)
        Me.LblPortOrExpDate.TabIndex = 6
        Me.LblPortOrExpDate.Text = "Port Name"
        '
        'BtnChangeLicense
        '
        Me.BtnChangeLicense.Location = New System.Drawing.Point(338, 336)
        Me.BtnChangeLicense.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnChangeLicense.Name = "BtnChangeLicense"
        Me.BtnChangeLicense.Size = New System.Drawing.Size(120, 25)
        Me.BtnChangeLicense.TabIndex = 12
        Me.BtnChangeLicense.Text = "Change License"
        Me.BtnChangeLicense.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.Location = New System.Drawing.Point(463, 336)
        Me.ButtonClose.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(100, 25)
        Me.ButtonClose.TabIndex = 13
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.BtnVerHistory)
        Me.PanelTop.Controls.Add(Me.PanelLine)
        Me.PanelTop.Controls.Add(Me.LblRights)
        Me.PanelTop.Controls.Add(Me.BtnLicenseAgreement)
        Me.PanelTop.Controls.Add(Me.PnlServerDetails)
        Me.PanelTop.Controls.Add(Me.BtnChangeLicense)
        Me.PanelTop.Controls.Add(Me.ButtonClose)
        Me.PanelTop.Controls.Add(Me.cmdReturnLicenseSA)
        Me.PanelTop.Controls.Add(Me.PnlBorrowLic)
        Me.PanelTop.Controls.Add(Me.TxtLicenseStatus)
        Me.PanelTop.Controls.Add(Me.TxtLicenseType)
        Me.PanelTop.Controls.Add(Me.LblLicenseStatus)
        Me.PanelTop.Controls.Add(Me.LblLicenseType)
        Me.PanelTop.Controls.Add(Me.TxtBuildNumber)
        Me.PanelTop.Controls.Add(Me.TxtProductName)
        Me.PanelTop.Controls.Add(Me.LblBuildNumber)
        Me.PanelTop.Controls.Add(Me.LblProductName)
        Me.PanelTop.Controls.Add(Me.PanelCount)
        Me.PanelTop.Controls.Add(Me.PictureBox1)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Margin = New System.Windows.Forms.Padding(2)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(572, 371)
        Me.PanelTop.TabIndex = 4
        '
        'BtnVerHistory
        '
        Me.BtnVerHistory.AccessibleName = "BtnVerHistory"
        Me.BtnVerHistory.Location = New System.Drawing.Point(536, 22)
        Me.BtnVerHistory.Name = "BtnVerHistory"
        Me.BtnVerHistory.Size = New System.Drawing.Size(26, 23)
        Me.BtnVerHistory.TabIndex = 79
        Me.BtnVerHistory.Text = "..."
        Me.ToolTip1.SetToolTip(Me.BtnVerHistory, "Show installed updates")
        Me.BtnVerHistory.UseVisualStyleBackColor = True
        '
        'PanelLine
        '
        Me.PanelLine.AccessibleName = "PanelLine"
        Me.PanelLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.PanelLine.Controls.Add(Me.Panel1)
        Me.PanelLine.Location = New System.Drawing.Point(218, 13)
        Me.PanelLine.Name = "PanelLine"
        Me.PanelLine.Padding = New System.Windows.Forms.Padding(1)
        Me.PanelLine.Size = New System.Drawing.Size(1, 340)
        Me.PanelLine.TabIndex = 78
        '
        'Panel1
        '
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(1, 1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(0, 338)
        Me.Panel1.TabIndex = 0
        '
        'LblRights
        '
        Me.LblRights.AccessibleName = "LblRights"
        Me.LblRights.AutoSize = True
        Me.LblRights.BackColor = System.Drawing.SystemColors.Window
        Me.LblRights.Location = New System.Drawing.Point(14, 125)
        Me.LblRights.Name = "LblRights"
        Me.LblRights.Size = New System.Drawing.Size(190, 13)
        Me.LblRights.TabIndex = 77
        Me.LblRights.Text = " © 2022 Contoso, Inc. All rights reserved."
        '
        'BtnLicenseAgreement
        '
        Me.BtnLicenseAgreement.AccessibleName = "BtnLicenseAgreement"
        Me.BtnLicenseAgreement.Location = New System.Drawing.Point(51, 338)
        Me.BtnLicenseAgreement.Name = "BtnLicenseAgreement"
        Me.BtnLicenseAgreement.Size = New System.Drawing.Size(120, 23)
        Me.BtnLicenseAgreement.TabIndex = 44
        Me.BtnLicenseAgreement.Text = "License Agreement"
        Me.BtnLicenseAgreement.UseVisualStyleBackColor = True
        '
        'PnlServerDetails
        '
        Me.PnlServerDetails.AccessibleName = "PnlServerDetails"
        Me.PnlServerDetails.Controls.Add(Me.PnlPortName)
        Me.PnlServerDetails.Controls.Add(Me.PnlServerName)
        Me.PnlServerDetails.Location = New System.Drawing.Point(224, 95)
        Me.PnlServerDetails.Name = "PnlServerDetails"
        Me.PnlServerDetails.Size = New System.Drawing.Size(341, 42)
        Me.PnlServerDetails.TabIndex = 43
        '
        'PnlPortName
        '
        Me.PnlPortName.Controls.Add(Me.TxtPortOrExpDate)
        Me.PnlPortName.Controls.Add(Me.LblPortOrExpDate)
        Me.PnlPortName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlPortName.Location = New System.Drawing.Point(225, 0)
        Me.PnlPortName.Name = "PnlPortName"
        Me.PnlPortName.Size = New System.Drawing.Size(116, 42)
        Me.PnlPortName.TabIndex = 2
        '
        'PnlServerName
        '
        Me.PnlServerName.Controls.Add(Me.txtServerName)
        Me.PnlServerName.Controls.Add(Me.LabelServerIPAddress)
        Me.PnlServerName.Dock = System.Windows.Forms.DockStyle.Left
        Me.PnlServerName.Location = New System.Drawing.Point(0, 0)
        Me.PnlServerName.Name = "PnlServerName"
        Me.PnlServerName.Size = New System.Drawing.Size(225, 42)
        Me.PnlServerName.TabIndex = 1
        '
        'cmdReturnLicenseSA
        '
        Me.cmdReturnLicenseSA.AccessibleName = "cmdReturnLicenseSA"
        Me.cmdReturnLicenseSA.Location = New System.Drawing.Point(463, 153)
        Me.cmdReturnLicenseSA.Name = "cmdReturnLicenseSA"
        Me.cmdReturnLicenseSA.Size = New System.Drawing.Size(100, 25)
        Me.cmdReturnLicenseSA.TabIndex = 9
        Me.cmdReturnLicenseSA.Text = "Transfer"
        Me.cmdReturnLicenseSA.UseVisualStyleBackColor = True
        '
        'PnlBorrowLic
        '
        Me.PnlBorrowLic.AccessibleName = "PnlBorrowLic"
        Me.PnlBorrowLic.Controls.Add(Me.lblBorrowAllow)
        Me.PnlBorrowLic.Controls.Add(Me.GroupLine1)
        Me.PnlBorrowLic.Controls.Add(Me.cmdGetBorrow)
        Me.PnlBorrowLic.Controls.Add(Me.DateTimePickerBorrow)
        Me.PnlBorrowLic.Controls.Add(Me.LblBorrow)
        Me.PnlBorrowLic.Location = New System.Drawing.Point(229, 193)
        Me.PnlBorrowLic.Name = "PnlBorrowLic"
        Me.PnlBorrowLic.Size = New System.Drawing.Size(340, 85)
        Me.PnlBorrowLic.TabIndex = 40
        '
        'lblBorrowAllow
        '
        Me.lblBorrowAllow.AccessibleDescription = "lblBorrowAllow"
        Me.lblBorrowAllow.AutoSize = True
        Me.lblBorrowAllow.ForeColor = System.Drawing.Color.Red
        Me.lblBorrowAllow.Location = New System.Drawing.Point(-2, 60)
        Me.lblBorrowAllow.Name = "lblBorrowAllow"
        Me.lblBorrowAllow.Size = New System.Drawing.Size(39, 13)
        Me.lblBorrowAllow.TabIndex = 41
        Me.lblBorrowAllow.Text = "Label6"
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "License Borrowing"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(-3, 3)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(335, 19)
        Me.GroupLine1.TabIndex = 40
        Me.GroupLine1.TextColor = System.Drawing.Color.Black
        '
        'cmdGetBorrow
        '
        Me.cmdGetBorrow.AccessibleName = "cmdGetBorrow"
        Me.cmdGetBorrow.BackColor = System.Drawing.SystemColors.Control
        Me.cmdGetBorrow.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.cmdGetBorrow.Location = New System.Drawing.Point(234, 34)
        Me.cmdGetBorrow.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdGetBorrow.Name = "cmdGetBorrow"
        Me.cmdGetBorrow.Size = New System.Drawing.Size(100, 25)
        Me.cmdGetBorrow.TabIndex = 11
        Me.cmdGetBorrow.Text = "Borrow"
        Me.cmdGetBorrow.UseVisualStyleBackColor = True
        '
        'DateTimePickerBorrow
        '
        Me.DateTimePickerBorrow.AccessibleName = "DateTimePickerBorrow"
        Me.DateTimePickerBorrow.CustomFormat = "DD-MMM-YYYY"
        Me.DateTimePickerBorrow.Location = New System.Drawing.Point(1, 38)
        Me.DateTimePickerBorrow.Margin = New System.Windows.Forms.Padding(2)
        Me.DateTimePickerBorrow.MinDate = New Date(2013, 2, 25, 0, 0, 0, 0)
        Me.DateTimePickerBorrow.Name = "DateTimePickerBorrow"
        Me.DateTimePickerBorrow.Size = New System.Drawing.Size(227, 20)
        Me.DateTimePickerBorrow.TabIndex = 10
        Me.DateTimePickerBorrow.Value = New Date(2021, 3, 30, 0, 0, 0, 0)
        '
        'LblBorrow
        '
        Me.LblBorrow.AccessibleName = "LblBorrow"
        Me.LblBorrow.AutoSize = True
        Me.LblBorrow.Location = New System.Drawing.Point(-3, 23)
        Me.LblBorrow.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblBorrow.Name = "LblBorrow"
        Me.LblBorrow.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.LblBorrow.Size = New System.Drawing.Size(62, 13)
        Me.LblBorrow.TabIndex = 39
        Me.LblBorrow.Text = "Borrow until"
        '
        'TxtLicenseStatus
        '
        Me.TxtLicenseStatus.AccessibleName = "TxtLicenseStatus"
        Me.TxtLicenseStatus.BackColor = System.Drawing.SystemColors.Control
        Me.TxtLicenseStatus.Location = New System.Drawing.Point(455, 70)
        Me.TxtLicenseStatus.Name = "TxtLicenseStatus"
        Me.TxtLicenseStatus.ReadOnly = True
        Me.TxtLicenseStatus.Size = New System.Drawing.Size(107, 20)
        Me.TxtLicenseStatus.TabIndex = 4
        Me.TxtLicenseStatus.TabStop = False
        '
        'TxtLicenseType
        '
        Me.TxtLicenseType.AccessibleName = "TxtLicenseType"
        Me.TxtLicenseType.BackColor = System.Drawing.SystemColors.Control
        Me.TxtLicenseType.Location = New System.Drawing.Point(230, 70)
        Me.TxtLicenseType.Name = "TxtLicenseType"
        Me.TxtLicenseType.ReadOnly = True
        Me.TxtLicenseType.Size = New System.Drawing.Size(215, 20)
        Me.TxtLicenseType.TabIndex = 3
        Me.TxtLicenseType.TabStop = False
        '
        'LblLicenseStatus
        '
        Me.LblLicenseStatus.AccessibleName = "LblLicenseStatus"
        Me.LblLicenseStatus.AutoSize = True
        Me.LblLicenseStatus.Location = New System.Drawing.Point(452, 52)
        Me.LblLicenseStatus.Name = "LblLicenseStatus"
        Me.LblLicenseStatus.Size = New System.Drawing.Size(77, 13)
        Me.LblLicenseStatus.TabIndex = 30
        Me.LblLicenseStatus.Text = "License Status"
        '
        'LblLicenseType
        '
        Me.LblLicenseType.AccessibleName = "LblLicenseType"
        Me.LblLicenseType.AutoSize = True
        Me.LblLicenseType.Location = New System.Drawing.Point(227, 52)
        Me.LblLicenseType.Name = "LblLicenseType"
        Me.LblLicenseType.Size = New System.Drawing.Size(71, 13)
        Me.LblLicenseType.TabIndex = 29
        Me.LblLicenseType.Text = "License Type"
        '
        'TxtBuildNumber
        '
        Me.TxtBuildNumber.AccessibleName = "TxtBuildNumber"
        Me.TxtBuildNumber.BackColor = System.Drawing.SystemColors.Control
        Me.TxtBuildNumber.Location = New System.Drawing.Point(455, 24)
        Me.TxtBuildNumber.Name = "TxtBuildNumber"
        Me.TxtBuildNumber.ReadOnly = True
        Me.TxtBuildNumber.Size = New System.Drawing.Size(74, 20)
        Me.TxtBuildNumber.TabIndex = 2
        Me.TxtBuildNumber.TabStop = False
        '
        'TxtProductName
        '
        Me.TxtProductName.AccessibleName = "TxtProductName"
        Me.TxtProductName.BackColor = System.Drawing.SystemColors.Control
        Me.TxtProductName.Location = New System.Drawing.Point(230, 24)
        Me.TxtProductName.Name = "TxtProductName"
        Me.TxtProductName.ReadOnly = True
        Me.TxtProductName.Size = New System.Drawing.Size(215, 20)
        Me.TxtProductName.TabIndex = 1
        Me.TxtProductName.TabStop = False
        '
        'LblBuildNumber
        '
        Me.LblBuildNumber.AccessibleName = "LblBuildNumber"
        Me.LblBuildNumber.AutoSize = True
        Me.LblBuildNumber.Location = New System.Drawing.Point(452, 8)
        Me.LblBuildNumber.Name = "LblBuildNumber"
        Me.LblBuildNumber.Size = New System.Drawing.Size(70, 13)
        Me.LblBuildNumber.TabIndex = 26
        Me.LblBuildNumber.Text = "Build Number"
        '
        'LblProductName
        '
        Me.LblProductName.AccessibleName = "LblProductName"
        Me.LblProductName.AutoSize = True
        Me.LblProductName.Location = New System.Drawing.Point(227, 8)
        Me.LblProductName.Name = "LblProductName"
        Me.LblProductName.Size = New System.Drawing.Size(75, 13)
        Me.LblProductName.TabIndex = 25
        Me.LblProductName.Text = "Product Name"
        '
        'PanelCount
        '
        Me.PanelCount.AccessibleName = "PanelCount"
        Me.PanelCount.Controls.Add(Me.TxtLicenseInUse)
        Me.PanelCount.Controls.Add(Me.TxtTotalLicense)
        Me.PanelCount.Controls.Add(Me.Label1)
        Me.PanelCount.Controls.Add(Me.Label5)
        Me.PanelCount.Location = New System.Drawing.Point(227, 139)
        Me.PanelCount.Name = "PanelCount"
        Me.PanelCount.Size = New System.Drawing.Size(200, 48)
        Me.PanelCount.TabIndex = 42
        '
        'TxtLicenseInUse
        '
        Me.TxtLicenseInUse.AccessibleName = "TxtLicenseInUse"
        Me.TxtLicenseInUse.BackColor = System.Drawing.SystemColors.Control
        Me.TxtLicenseInUse.Location = New System.Drawing.Point(108, 18)
        Me.TxtLicenseInUse.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtLicenseInUse.MaxLength = 8
        Me.TxtLicenseInUse.Name = "TxtLicenseInUse"
        Me.TxtLicenseInUse.ReadOnly = True
        Me.TxtLicenseInUse.Size = New System.Drawing.Size(91, 20)
        Me.TxtLicenseInUse.TabIndex = 8
        Me.TxtLicenseInUse.TabStop = False
        '
        'TxtTotalLicense
        '
        Me.TxtTotalLicense.AccessibleName = "TxtTotalLicense"
        Me.TxtTotalLicense.BackColor = System.Drawing.SystemColors.Control
        Me.TxtTotalLicense.Location = New System.Drawing.Point(3, 18)
        Me.TxtTotalLicense.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtTotalLicense.Name = "TxtTotalLicense"
        Me.TxtTotalLicense.ReadOnly = True
        Me.TxtTotalLicense.Size = New System.Drawing.Size(91, 20)
        Me.TxtTotalLicense.TabIndex = 7
        Me.TxtTotalLicense.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 1)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 33
        Me.Label1.Text = "No. of License"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(105, 2)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(77, 13)
        Me.Label5.TabIndex = 35
        Me.Label5.Text = "License in Use"
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox1.Image = My.Resources.Resources.LicenseManagerSplash_STA_CAD2022
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Padding = New System.Windows.Forms.Padding(10)
        Me.PictureBox1.Size = New System.Drawing.Size(220, 371)
        Me.PictureBox1.TabIndex = 24
        Me.PictureBox1.TabStop = False
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.PictureBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Location = New System.Drawing.Point(5, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(602, 374)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "License Options"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox2.Location = New System.Drawing.Point(3, 3)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(199, 368)
        Me.PictureBox2.TabIndex = 24
        Me.PictureBox2.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.GroupBox4)
        Me.GroupBox3.Controls.Add(Me.Button3)
        Me.GroupBox3.Controls.Add(Me.Button4)
        Me.GroupBox3.Controls.Add(Me.RadioButton1)
        Me.GroupBox3.Controls.Add(Me.RadioButton2)
        Me.GroupBox3.Location = New System.Drawing.Point(207, 13)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(375, 287)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "License Options"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.Button2)
        Me.GroupBox4.Controls.Add(Me.Label3)
        Me.GroupBox4.Controls.Add(Me.TextBox1)
        Me.GroupBox4.Controls.Add(Me.TextBox2)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Location = New System.Drawing.Point(29, 99)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(341, 105)
        Me.GroupBox4.TabIndex = 11
        Me.GroupBox4.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 84)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(171, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "* To borrow a license click Borrow."
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(262, 72)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(67, 25)
        Me.Button2.TabIndex = 10
        Me.Button2.Text = "Apply"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(7, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(134, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Server IP Address/ Name"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(151, 20)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(184, 20)
        Me.TextBox1.TabIndex = 5
        Me.TextBox1.Text = "localhost"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(151, 46)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(184, 20)
        Me.TextBox2.TabIndex = 7
        Me.TextBox2.Text = "27000"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(7, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(134, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Server Port"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(290, 29)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(67, 25)
        Me.Button3.TabIndex = 9
        Me.Button3.Text = "Activate"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(635, 132)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.TabIndex = 8
        Me.Button4.Text = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.Location = New System.Drawing.Point(29, 67)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(178, 26)
        Me.RadioButton1.TabIndex = 1
        Me.RadioButton1.Text = "Network License"
        '
        'RadioButton2
        '
        Me.RadioButton2.Location = New System.Drawing.Point(29, 31)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(178, 21)
        Me.RadioButton2.TabIndex = 0
        Me.RadioButton2.Text = "Stand Alone License"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.PictureBox4)
        Me.TabPage2.Controls.Add(Me.TextBox3)
        Me.TabPage2.Controls.Add(Me.Button5)
        Me.TabPage2.Location = New System.Drawing.Point(5, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(602, 374)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "License Details"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'PictureBox4
        '
        Me.PictureBox4.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox4.Location = New System.Drawing.Point(3, 3)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(199, 368)
        Me.PictureBox4.TabIndex = 23
        Me.PictureBox4.TabStop = False
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(209, 7)
        Me.TextBox3.Multiline = True
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ReadOnly = True
        Me.TextBox3.Size = New System.Drawing.Size(382, 280)
        Me.TextBox3.TabIndex = 21
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(524, 301)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(67, 25)
        Me.Button5.TabIndex = 19
        Me.Button5.Text = "Refresh"
        '
        'TabPage3
        '
        Me.TabPage3.Location = New System.Drawing.Point(5, 23)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(602, 374)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "License Barrow"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'FLicenseSettings
        '
        Me.AcceptButton = Me.BtnChangeLicense
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(572, 371)
        Me.Controls.Add(Me.PanelTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.Name = "FLicenseSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "HyDraw CAD 2022 License Manager"
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.PanelLine.ResumeLayout(False)
        Me.PnlServerDetails.ResumeLayout(False)
        Me.PnlPortName.ResumeLayout(False)
        Me.PnlPortName.PerformLayout()
        Me.PnlServerName.ResumeLayout(False)
        Me.PnlServerName.PerformLayout()
        Me.PnlBorrowLic.ResumeLayout(False)
        Me.PnlBorrowLic.PerformLayout()
        Me.PanelCount.ResumeLayout(False)
        Me.PanelCount.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LblBorrow As Label
    Friend WithEvents DateTimePickerBorrow As DateTimePicker
    Friend WithEvents cmdGetBorrow As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtTotalLicense As TextBox
    Friend WithEvents TxtLicenseInUse As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtLicenseStatus As TextBox
    Friend WithEvents TxtLicenseType As TextBox
    Friend WithEvents LblLicenseStatus As Label
    Friend WithEvents LblLicenseType As Label
    Friend WithEvents TxtBuildNumber As TextBox
    Friend WithEvents TxtProductName As TextBox
    Friend WithEvents LblBuildNumber As Label
    Friend WithEvents LblProductName As Label
    Friend WithEvents PnlBorrowLic As Panel
    Friend WithEvents cmdReturnLicenseSA As Button
    Friend WithEvents PanelCount As Panel
    Friend WithEvents PnlServerDetails As Panel
    Friend WithEvents PnlPortName As Panel
    Friend WithEvents PnlServerName As Panel
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents BtnLicenseAgreement As Button
    Friend WithEvents LblRights As Label
    Friend WithEvents PanelLine As Panel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents BtnVerHistory As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents lblBorrowAllow As Windows.Forms.Label
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents TxtPortOrExpDate As System.Windows.Forms.TextBox
    Friend WithEvents BtnChangeLicense As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents LblPortOrExpDate As System.Windows.Forms.Label
    Friend WithEvents LabelServerIPAddress As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TabPage1 As Windows.Forms.TabPage
    Friend WithEvents PictureBox2 As Windows.Forms.PictureBox
    Friend WithEvents GroupBox3 As Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As Windows.Forms.GroupBox
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents Button2 As Windows.Forms.Button
    Friend WithEvents Label3 As Windows.Forms.Label
    Friend WithEvents TextBox1 As Windows.Forms.TextBox
    Friend WithEvents TextBox2 As Windows.Forms.TextBox
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents Button3 As Windows.Forms.Button
    Friend WithEvents Button4 As Windows.Forms.Button
    Friend WithEvents RadioButton1 As Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As Windows.Forms.RadioButton
    Friend WithEvents TabPage2 As Windows.Forms.TabPage
    Friend WithEvents PictureBox4 As Windows.Forms.PictureBox
    Friend WithEvents TextBox3 As Windows.Forms.TextBox
    Friend WithEvents Button5 As Windows.Forms.Button
    Friend WithEvents TabPage3 As Windows.Forms.TabPage
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
End Class
