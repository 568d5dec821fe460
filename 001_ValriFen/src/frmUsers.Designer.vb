Partial Class frmUsers
    Inherits System.Windows.Forms.Form


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUsers))
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblAL = New System.Windows.Forms.Label()
        Me.cbAL = New System.Windows.Forms.ComboBox()
        Me.lblValFrom = New System.Windows.Forms.Label()
        Me.dtpStart = New System.Windows.Forms.DateTimePicker()
        Me.lblValTo = New System.Windows.Forms.Label()
        Me.dtpEnd = New System.Windows.Forms.DateTimePicker()
        Me.ilIkoni = New System.Windows.Forms.ImageList(Me.components)
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnChange = New System.Windows.Forms.Button()
        Me.picFoto = New System.Windows.Forms.PictureBox()
        Me.cmsImage = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiCopyImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiPasteImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSaveImageToFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnSetFoto = New System.Windows.Forms.Button()
        Me.cboxSearch = New System.Windows.Forms.ComboBox()
        Me.ofdFoto = New System.Windows.Forms.OpenFileDialog()
        Me.cbDepartment = New System.Windows.Forms.ComboBox()
        Me.lblDepartment = New System.Windows.Forms.Label()
        Me.btnUnsetFoto = New System.Windows.Forms.Button()
        Me.gbTabBiometry = New System.Windows.Forms.GroupBox()
        Me.lblF5 = New System.Windows.Forms.Label()
        Me.cmsFinger = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiEnroll = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDelete_All = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiWriteF1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiWriteF2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblF7 = New System.Windows.Forms.Label()
        Me.lblF8 = New System.Windows.Forms.Label()
        Me.lblF9 = New System.Windows.Forms.Label()
        Me.lblF6 = New System.Windows.Forms.Label()
        Me.lblF0 = New System.Windows.Forms.Label()
        Me.lblF4 = New System.Windows.Forms.Label()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.lblF1 = New System.Windows.Forms.Label()
        Me.lblF3 = New System.Windows.Forms.Label()
        Me.lblF2 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.tvEnroll = New System.Windows.Forms.TreeView()
        Me.picHands = New System.Windows.Forms.PictureBox()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.dgvUsers = New System.Windows.Forms.DataGridView()
        Me.Ime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSelect_All = New System.Windows.Forms.Button()
        Me.btnClear_All = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblUserId = New System.Windows.Forms.Label()
        Me.txtId = New System.Windows.Forms.TextBox()
        Me.lblKeycode = New System.Windows.Forms.Label()
        Me.txtKeycode = New System.Windows.Forms.TextBox()
        Me.lblSiteCode = New System.Windows.Forms.Label()
        Me.lblUserCode = New System.Windows.Forms.Label()
        Me.txtSiteCode = New System.Windows.Forms.TextBox()
        Me.txtUserCode = New System.Windows.Forms.TextBox()
        Me.btnReadCardID = New System.Windows.Forms.Button()
        Me.tmrFindHid = New System.Windows.Forms.Timer(Me.components)
        Me.lblW261 = New System.Windows.Forms.Label()
        Me.lblID = New System.Windows.Forms.Label()
        Me.lblW262 = New System.Windows.Forms.Label()
        Me.lblW263 = New System.Windows.Forms.Label()
        Me.lblSCode = New System.Windows.Forms.Label()
        Me.lblUCode = New System.Windows.Forms.Label()
        Me.btnReadCardDetails = New System.Windows.Forms.Button()
        Me.tmrEnroll = New System.Windows.Forms.Timer(Me.components)
        Me.gbParameters = New System.Windows.Forms.GroupBox()
        Me.gbUsersGrid = New System.Windows.Forms.GroupBox()
        Me.cboxSearchByID = New System.Windows.Forms.ComboBox()
        Me.lblFindByID = New System.Windows.Forms.Label()
        Me.lblFindByName = New System.Windows.Forms.Label()
        Me.gbTabBasic = New System.Windows.Forms.GroupBox()
        Me.btnWebcam = New System.Windows.Forms.Button()
        Me.tmrUSB = New System.Windows.Forms.Timer(Me.components)
        Me.pbDesktopReader = New System.Windows.Forms.PictureBox()
        Me.gbReadCard = New System.Windows.Forms.GroupBox()
        Me.rbNXT = New System.Windows.Forms.RadioButton()
        Me.rbMIFARE = New System.Windows.Forms.RadioButton()
        Me.rbAWID = New System.Windows.Forms.RadioButton()
        Me.rbHID = New System.Windows.Forms.RadioButton()
        Me.rbEM = New System.Windows.Forms.RadioButton()
        Me.toolTipX = New System.Windows.Forms.ToolTip(Me.components)
        Me.sfdSaveImage = New System.Windows.Forms.SaveFileDialog()
        Me.btnClearFilters = New System.Windows.Forms.Button()
        Me.btnFilter = New System.Windows.Forms.Button()
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsImage.SuspendLayout()
        Me.gbTabBiometry.SuspendLayout()
        Me.cmsFinger.SuspendLayout()
        CType(Me.picHands, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbParameters.SuspendLayout()
        Me.gbUsersGrid.SuspendLayout()
        Me.gbTabBasic.SuspendLayout()
        CType(Me.pbDesktopReader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbReadCard.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserName.Location = New System.Drawing.Point(7, 18)
        Me.lblUserName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(74, 16)
        Me.lblUserName.TabIndex = 2
        Me.lblUserName.Text = "User name"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(196, 14)
        Me.txtName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtName.MaxLength = 40
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(404, 22)
        Me.txtName.TabIndex = 2
        '
        'lblAL
        '
        Me.lblAL.AutoSize = True
        Me.lblAL.BackColor = System.Drawing.SystemColors.Control
        Me.lblAL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAL.Location = New System.Drawing.Point(16, 26)
        Me.lblAL.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAL.Name = "lblAL"
        Me.lblAL.Size = New System.Drawing.Size(85, 16)
        Me.lblAL.TabIndex = 4
        Me.lblAL.Text = "Access level"
        '
        'cbAL
        '
        Me.cbAL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAL.FormattingEnabled = True
        Me.cbAL.Location = New System.Drawing.Point(221, 18)
        Me.cbAL.Margin = New System.Windows.Forms.Padding(4)
        Me.cbAL.Name = "cbAL"
        Me.cbAL.Size = New System.Drawing.Size(275, 24)
        Me.cbAL.TabIndex = 0
        '
        'lblValFrom
        '
        Me.lblValFrom.AutoSize = True
        Me.lblValFrom.BackColor = System.Drawing.SystemColors.Control
        Me.lblValFrom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblValFrom.Location = New System.Drawing.Point(16, 81)
        Me.lblValFrom.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblValFrom.Name = "lblValFrom"
        Me.lblValFrom.Size = New System.Drawing.Size(68, 16)
        Me.lblValFrom.TabIndex = 6
        Me.lblValFrom.Text = "Valid from"
        '
        'dtpStart
        '
        Me.dtpStart.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpStart.Location = New System.Drawing.Point(221, 78)
        Me.dtpStart.Margin = New System.Windows.Forms.Padding(4)
        Me.dtpStart.MaxDate = New Date(2099, 12, 31, 0, 0, 0, 0)
        Me.dtpStart.MinDate = New Date(2010, 1, 1, 0, 0, 0, 0)
        Me.dtpStart.Name = "dtpStart"
        Me.dtpStart.Size = New System.Drawing.Size(120, 22)
        Me.dtpStart.TabIndex = 4
        Me.dtpStart.Value = New Date(2010, 1, 1, 0, 0, 0, 0)
        '
        'lblValTo
        '
        Me.lblValTo.AutoSize = True
        Me.lblValTo.BackColor = System.Drawing.SystemColors.Control
        Me.lblValTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblValTo.Location = New System.Drawing.Point(16, 111)
        Me.lblValTo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblValTo.Name = "lblValTo"
        Me.lblValTo.Size = New System.Drawing.Size(65, 16)
        Me.lblValTo.TabIndex = 8
        Me.lblValTo.Text = "Valid until"
        '
        'dtpEnd
        '
        Me.dtpEnd.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpEnd.Location = New System.Drawing.Point(221, 108)
        Me.dtpEnd.Margin = New System.Windows.Forms.Padding(4)
        Me.dtpEnd.MaxDate = New Date(2099, 12, 31, 0, 0, 0, 0)
        Me.dtpEnd.MinDate = New Date(2010, 1, 1, 0, 0, 0, 0)
        Me.dtpEnd.Name = "dtpEnd"
        Me.dtpEnd.Size = New System.Drawing.Size(120, 22)
        Me.dtpEnd.TabIndex = 5
        Me.dtpEnd.Value = New Date(2010, 1, 1, 0, 0, 0, 0)
        '
        'ilIkoni
        '
        Me.ilIkoni.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilIkoni.ImageSize = New System.Drawing.Size(26, 26)
        Me.ilIkoni.TransparentColor = System.Drawing.Color.Transparent
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnDelete.BackColor = System.Drawing.SystemColors.Control
        Me.btnDelete.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.btnDelete.FlatAppearance.BorderSize = 3
        Me.btnDelete.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnDelete.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnDelete.ForeColor = System.Drawing.Color.Red
        Me.btnDelete.Location = New System.Drawing.Point(1151, 575)
        Me.btnDelete.Margin = New System.Windows.Forms.Padding(4, 4, 4, 10)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(115, 41)
        Me.btnDelete.TabIndex = 13
        Me.btnDelete.Tag = ""
        Me.btnDelete.Text = "Delete user"
        Me.btnDelete.UseVisualStyleBackColor = False
        '
        'btnNew
        '
        Me.btnNew.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnNew.BackColor = System.Drawing.SystemColors.Control
        Me.btnNew.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.btnNew.FlatAppearance.BorderSize = 3
        Me.btnNew.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnNew.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnNew.ForeColor = System.Drawing.Color.Blue
        Me.btnNew.Location = New System.Drawing.Point(731, 575)
        Me.btnNew.Margin = New System.Windows.Forms.Padding(4, 4, 4, 10)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(115, 41)
        Me.btnNew.TabIndex = 10
        Me.btnNew.Text = "New"
        Me.btnNew.UseVisualStyleBackColor = False
        '
        'btnChange
        '
        Me.btnChange.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnChange.BackColor = System.Drawing.SystemColors.Control
        Me.btnChange.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.btnChange.FlatAppearance.BorderSize = 3
        Me.btnChange.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnChange.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnChange.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnChange.ForeColor = System.Drawing.Color.Green
        Me.btnChange.Location = New System.Drawing.Point(1011, 575)
        Me.btnChange.Margin = New System.Windows.Forms.Padding(4, 4, 4, 10)
        Me.btnChange.Name = "btnChange"
        Me.btnChange.Size = New System.Drawing.Size(115, 41)
        Me.btnChange.TabIndex = 12
        Me.btnChange.Text = "Save changes"
        Me.btnChange.UseVisualStyleBackColor = False
        '
        'picFoto
        '
        Me.picFoto.BackColor = System.Drawing.SystemColors.Control
        Me.picFoto.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picFoto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picFoto.ContextMenuStrip = Me.cmsImage
        Me.picFoto.Location = New System.Drawing.Point(310, 313)
        Me.picFoto.Name = "picFoto"
        Me.picFoto.Size = New System.Drawing.Size(124, 148)
        Me.picFoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picFoto.TabIndex = 18
        Me.picFoto.TabStop = False
        '
        'cmsImage
        '
        Me.cmsImage.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiCopyImage, Me.tsmiPasteImage, Me.tsmiSaveImageToFile})
        Me.cmsImage.Name = "cmsImage"
        Me.cmsImage.Size = New System.Drawing.Size(132, 70)
        '
        'tsmiCopyImage
        '
        Me.tsmiCopyImage.Name = "tsmiCopyImage"
        Me.tsmiCopyImage.Size = New System.Drawing.Size(131, 22)
        Me.tsmiCopyImage.Text = "Copy"
        '
        'tsmiPasteImage
        '
        Me.tsmiPasteImage.Name = "tsmiPasteImage"
        Me.tsmiPasteImage.Size = New System.Drawing.Size(131, 22)
        Me.tsmiPasteImage.Text = "Paste"
        '
        'tsmiSaveImageToFile
        '
        Me.tsmiSaveImageToFile.Name = "tsmiSaveImageToFile"
        Me.tsmiSaveImageToFile.Size = New System.Drawing.Size(131, 22)
        Me.tsmiSaveImageToFile.Text = "Save to file"
        '
        'btnSetFoto
        '
        Me.btnSetFoto.BackColor = System.Drawing.SystemColors.Control
        Me.btnSetFoto.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnSetFoto.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnSetFoto.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnSetFoto.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSetFoto.Location = New System.Drawing.Point(310, 467)
        Me.btnSetFoto.Name = "btnSetFoto"
        Me.btnSetFoto.Size = New System.Drawing.Size(34, 24)
        Me.btnSetFoto.TabIndex = 2
        Me.btnSetFoto.UseVisualStyleBackColor = True
        '
        'cboxSearch
        '
        Me.cboxSearch.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboxSearch.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboxSearch.Location = New System.Drawing.Point(6, 55)
        Me.cboxSearch.Name = "cboxSearch"
        Me.cboxSearch.Size = New System.Drawing.Size(280, 24)
        Me.cboxSearch.Sorted = True
        Me.cboxSearch.TabIndex = 1
        '
        'ofdFoto
        '
        Me.ofdFoto.Filter = "Image Files (*.JPG, *.PNG, *.WMF, *.GIF, *.ICO, *.BMP)|*.jpg;*.png;*.wmf;*.gif;*.i" & _
    "co;*.bmp"
        Me.ofdFoto.InitialDirectory = "Images"
        Me.ofdFoto.RestoreDirectory = True
        Me.ofdFoto.SupportMultiDottedExtensions = True
        '
        'cbDepartment
        '
        Me.cbDepartment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDepartment.FormattingEnabled = True
        Me.cbDepartment.Location = New System.Drawing.Point(221, 47)
        Me.cbDepartment.Margin = New System.Windows.Forms.Padding(4)
        Me.cbDepartment.Name = "cbDepartment"
        Me.cbDepartment.Size = New System.Drawing.Size(275, 24)
        Me.cbDepartment.TabIndex = 1
        '
        'lblDepartment
        '
        Me.lblDepartment.AutoSize = True
        Me.lblDepartment.BackColor = System.Drawing.SystemColors.Control
        Me.lblDepartment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDepartment.Location = New System.Drawing.Point(16, 55)
        Me.lblDepartment.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDepartment.Name = "lblDepartment"
        Me.lblDepartment.Size = New System.Drawing.Size(78, 16)
        Me.lblDepartment.TabIndex = 22
        Me.lblDepartment.Text = "Department"
        '
        'btnUnsetFoto
        '
        Me.btnUnsetFoto.BackColor = System.Drawing.SystemColors.Control
        Me.btnUnsetFoto.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnUnsetFoto.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnUnsetFoto.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnUnsetFoto.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnUnsetFoto.Location = New System.Drawing.Point(400, 467)
        Me.btnUnsetFoto.Name = "btnUnsetFoto"
        Me.btnUnsetFoto.Size = New System.Drawing.Size(34, 24)
        Me.btnUnsetFoto.TabIndex = 3
        Me.btnUnsetFoto.UseVisualStyleBackColor = True
        '
        'gbTabBiometry
        '
        Me.gbTabBiometry.Controls.Add(Me.lblF5)
        Me.gbTabBiometry.Controls.Add(Me.lblF7)
        Me.gbTabBiometry.Controls.Add(Me.lblF8)
        Me.gbTabBiometry.Controls.Add(Me.lblF9)
        Me.gbTabBiometry.Controls.Add(Me.lblF6)
        Me.gbTabBiometry.Controls.Add(Me.lblF0)
        Me.gbTabBiometry.Controls.Add(Me.lblF4)
        Me.gbTabBiometry.Controls.Add(Me.lblMessage)
        Me.gbTabBiometry.Controls.Add(Me.lblF1)
        Me.gbTabBiometry.Controls.Add(Me.lblF3)
        Me.gbTabBiometry.Controls.Add(Me.lblF2)
        Me.gbTabBiometry.Controls.Add(Me.Label12)
        Me.gbTabBiometry.Controls.Add(Me.tvEnroll)
        Me.gbTabBiometry.Controls.Add(Me.picHands)
        Me.gbTabBiometry.Location = New System.Drawing.Point(829, 163)
        Me.gbTabBiometry.Name = "gbTabBiometry"
        Me.gbTabBiometry.Size = New System.Drawing.Size(437, 392)
        Me.gbTabBiometry.TabIndex = 40
        Me.gbTabBiometry.TabStop = False
        '
        'lblF5
        '
        Me.lblF5.ContextMenuStrip = Me.cmsFinger
        Me.lblF5.ForeColor = System.Drawing.Color.White
        Me.lblF5.ImageList = Me.ilIkoni
        Me.lblF5.Location = New System.Drawing.Point(218, 106)
        Me.lblF5.Name = "lblF5"
        Me.lblF5.Size = New System.Drawing.Size(30, 30)
        Me.lblF5.TabIndex = 51
        Me.lblF5.Tag = "5"
        Me.lblF5.Text = "100"
        Me.lblF5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmsFinger
        '
        Me.cmsFinger.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiEnroll, Me.tsmiDelete, Me.tsmiDelete_All, Me.tsmiWriteF1, Me.tsmiWriteF2})
        Me.cmsFinger.Name = "ContextMenuStrip1"
        Me.cmsFinger.Size = New System.Drawing.Size(172, 136)
        '
        'tsmiEnroll
        '
        Me.tsmiEnroll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiEnroll.Name = "tsmiEnroll"
        Me.tsmiEnroll.Size = New System.Drawing.Size(171, 22)
        Me.tsmiEnroll.Text = "tsmiEnroll"
        '
        'tsmiDelete
        '
        Me.tsmiDelete.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiDelete.Name = "tsmiDelete"
        Me.tsmiDelete.Size = New System.Drawing.Size(171, 22)
        Me.tsmiDelete.Text = "Delete"
        '
        'tsmiDelete_All
        '
        Me.tsmiDelete_All.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiDelete_All.Name = "tsmiDelete_All"
        Me.tsmiDelete_All.Size = New System.Drawing.Size(171, 22)
        Me.tsmiDelete_All.Text = "Delete all"
        '
        'tsmiWriteF1
        '
        Me.tsmiWriteF1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiWriteF1.Name = "tsmiWriteF1"
        Me.tsmiWriteF1.Size = New System.Drawing.Size(171, 22)
        Me.tsmiWriteF1.Text = "Write to card as F1"
        '
        'tsmiWriteF2
        '
        Me.tsmiWriteF2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiWriteF2.Name = "tsmiWriteF2"
        Me.tsmiWriteF2.Size = New System.Drawing.Size(171, 22)
        Me.tsmiWriteF2.Text = "Write to card as F2"
        '
        'lblF7
        '
        Me.lblF7.ContextMenuStrip = Me.cmsFinger
        Me.lblF7.ForeColor = System.Drawing.Color.White
        Me.lblF7.ImageList = Me.ilIkoni
        Me.lblF7.Location = New System.Drawing.Point(326, 13)
        Me.lblF7.Name = "lblF7"
        Me.lblF7.Size = New System.Drawing.Size(30, 30)
        Me.lblF7.TabIndex = 52
        Me.lblF7.Tag = "7"
        Me.lblF7.Text = "100"
        Me.lblF7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblF8
        '
        Me.lblF8.ContextMenuStrip = Me.cmsFinger
        Me.lblF8.ForeColor = System.Drawing.Color.White
        Me.lblF8.ImageList = Me.ilIkoni
        Me.lblF8.Location = New System.Drawing.Point(370, 57)
        Me.lblF8.Name = "lblF8"
        Me.lblF8.Size = New System.Drawing.Size(30, 30)
        Me.lblF8.TabIndex = 53
        Me.lblF8.Tag = "8"
        Me.lblF8.Text = "100"
        Me.lblF8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblF9
        '
        Me.lblF9.ContextMenuStrip = Me.cmsFinger
        Me.lblF9.ForeColor = System.Drawing.Color.White
        Me.lblF9.ImageList = Me.ilIkoni
        Me.lblF9.Location = New System.Drawing.Point(391, 125)
        Me.lblF9.Name = "lblF9"
        Me.lblF9.Size = New System.Drawing.Size(30, 30)
        Me.lblF9.TabIndex = 54
        Me.lblF9.Tag = "9"
        Me.lblF9.Text = "100"
        Me.lblF9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblF6
        '
        Me.lblF6.ContextMenuStrip = Me.cmsFinger
        Me.lblF6.ForeColor = System.Drawing.Color.White
        Me.lblF6.ImageList = Me.ilIkoni
        Me.lblF6.Location = New System.Drawing.Point(271, 28)
        Me.lblF6.Name = "lblF6"
        Me.lblF6.Size = New System.Drawing.Size(30, 30)
        Me.lblF6.TabIndex = 55
        Me.lblF6.Tag = "6"
        Me.lblF6.Text = "100"
        Me.lblF6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblF0
        '
        Me.lblF0.ContextMenuStrip = Me.cmsFinger
        Me.lblF0.ForeColor = System.Drawing.Color.White
        Me.lblF0.ImageList = Me.ilIkoni
        Me.lblF0.Location = New System.Drawing.Point(9, 125)
        Me.lblF0.Name = "lblF0"
        Me.lblF0.Size = New System.Drawing.Size(30, 30)
        Me.lblF0.TabIndex = 46
        Me.lblF0.Tag = "0"
        Me.lblF0.Text = "100"
        Me.lblF0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblF4
        '
        Me.lblF4.ContextMenuStrip = Me.cmsFinger
        Me.lblF4.ForeColor = System.Drawing.Color.White
        Me.lblF4.ImageList = Me.ilIkoni
        Me.lblF4.Location = New System.Drawing.Point(182, 106)
        Me.lblF4.Name = "lblF4"
        Me.lblF4.Size = New System.Drawing.Size(30, 30)
        Me.lblF4.TabIndex = 50
        Me.lblF4.Tag = "4"
        Me.lblF4.Text = "100"
        Me.lblF4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.BackColor = System.Drawing.SystemColors.Control
        Me.lblMessage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMessage.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblMessage.Location = New System.Drawing.Point(11, 202)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(11, 16)
        Me.lblMessage.TabIndex = 43
        Me.lblMessage.Text = "."
        '
        'lblF1
        '
        Me.lblF1.ContextMenuStrip = Me.cmsFinger
        Me.lblF1.ForeColor = System.Drawing.Color.White
        Me.lblF1.ImageList = Me.ilIkoni
        Me.lblF1.Location = New System.Drawing.Point(23, 57)
        Me.lblF1.Name = "lblF1"
        Me.lblF1.Size = New System.Drawing.Size(30, 30)
        Me.lblF1.TabIndex = 47
        Me.lblF1.Tag = "1"
        Me.lblF1.Text = "100"
        Me.lblF1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblF3
        '
        Me.lblF3.ContextMenuStrip = Me.cmsFinger
        Me.lblF3.ForeColor = System.Drawing.Color.White
        Me.lblF3.ImageList = Me.ilIkoni
        Me.lblF3.Location = New System.Drawing.Point(134, 28)
        Me.lblF3.Name = "lblF3"
        Me.lblF3.Size = New System.Drawing.Size(30, 30)
        Me.lblF3.TabIndex = 49
        Me.lblF3.Tag = "3"
        Me.lblF3.Text = "100"
        Me.lblF3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblF2
        '
        Me.lblF2.ContextMenuStrip = Me.cmsFinger
        Me.lblF2.ForeColor = System.Drawing.Color.White
        Me.lblF2.ImageList = Me.ilIkoni
        Me.lblF2.Location = New System.Drawing.Point(72, 13)
        Me.lblF2.Name = "lblF2"
        Me.lblF2.Size = New System.Drawing.Size(30, 30)
        Me.lblF2.TabIndex = 48
        Me.lblF2.Tag = "2"
        Me.lblF2.Text = "100"
        Me.lblF2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.SystemColors.Control
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(9, 234)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.MaximumSize = New System.Drawing.Size(300, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(143, 32)
        Me.Label12.TabIndex = 44
        Me.Label12.Text = "Select reader to Enroll," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Send or Delete user"
        '
        'tvEnroll
        '
        Me.tvEnroll.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.tvEnroll.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvEnroll.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.tvEnroll.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.tvEnroll.HideSelection = False
        Me.tvEnroll.ImageIndex = 0
        Me.tvEnroll.ImageList = Me.ilIkoni
        Me.tvEnroll.Location = New System.Drawing.Point(14, 269)
        Me.tvEnroll.Name = "tvEnroll"
        Me.tvEnroll.SelectedImageIndex = 0
        Me.tvEnroll.Size = New System.Drawing.Size(265, 113)
        Me.tvEnroll.TabIndex = 3
        '
        'picHands
        '
        Me.picHands.BackgroundImage = My.Resources.Resources.HandsTransparent
        Me.picHands.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picHands.Location = New System.Drawing.Point(10, 11)
        Me.picHands.Name = "picHands"
        Me.picHands.Size = New System.Drawing.Size(413, 188)
        Me.picHands.TabIndex = 45
        Me.picHands.TabStop = False
        '
        'lblTime
        '
        Me.lblTime.BackColor = System.Drawing.SystemColors.Control
        Me.lblTime.CausesValidation = False
        Me.lblTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold)
        Me.lblTime.ForeColor = System.Drawing.Color.White
        Me.lblTime.Image = My.Resources.Resources.WaitTime
        Me.lblTime.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblTime.Location = New System.Drawing.Point(1219, 128)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(47, 38)
        Me.lblTime.TabIndex = 42
        Me.lblTime.Text = "23"
        Me.lblTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblTime.UseMnemonic = False
        Me.lblTime.Visible = False
        '
        'dgvUsers
        '
        Me.dgvUsers.AllowUserToAddRows = False
        Me.dgvUsers.AllowUserToDeleteRows = False
        Me.dgvUsers.AllowUserToResizeRows = False
        Me.dgvUsers.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvUsers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Ime})
        Me.dgvUsers.Location = New System.Drawing.Point(6, 131)
        Me.dgvUsers.MultiSelect = False
        Me.dgvUsers.Name = "dgvUsers"
        Me.dgvUsers.RowHeadersVisible = False
        Me.dgvUsers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvUsers.Size = New System.Drawing.Size(286, 414)
        Me.dgvUsers.TabIndex = 0
        '
        'Ime
        '
        Me.Ime.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Ime.HeaderText = "Name"
        Me.Ime.Name = "Ime"
        Me.Ime.ReadOnly = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.btnCancel.FlatAppearance.BorderSize = 3
        Me.btnCancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancel.Location = New System.Drawing.Point(871, 575)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(115, 41)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.Visible = False
        '
        'btnSelect_All
        '
        Me.btnSelect_All.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnSelect_All.BackColor = System.Drawing.SystemColors.Control
        Me.btnSelect_All.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSelect_All.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.btnSelect_All.FlatAppearance.BorderSize = 3
        Me.btnSelect_All.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnSelect_All.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnSelect_All.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnSelect_All.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSelect_All.Location = New System.Drawing.Point(585, 575)
        Me.btnSelect_All.Margin = New System.Windows.Forms.Padding(5)
        Me.btnSelect_All.Name = "btnSelect_All"
        Me.btnSelect_All.Size = New System.Drawing.Size(121, 41)
        Me.btnSelect_All.TabIndex = 9
        Me.btnSelect_All.Text = "Select all"
        Me.btnSelect_All.UseVisualStyleBackColor = True
        Me.btnSelect_All.Visible = False
        '
        'btnClear_All
        '
        Me.btnClear_All.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnClear_All.BackColor = System.Drawing.SystemColors.Control
        Me.btnClear_All.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnClear_All.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.btnClear_All.FlatAppearance.BorderSize = 3
        Me.btnClear_All.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnClear_All.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnClear_All.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnClear_All.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnClear_All.Location = New System.Drawing.Point(439, 575)
        Me.btnClear_All.Margin = New System.Windows.Forms.Padding(5)
        Me.btnClear_All.Name = "btnClear_All"
        Me.btnClear_All.Size = New System.Drawing.Size(121, 41)
        Me.btnClear_All.TabIndex = 8
        Me.btnClear_All.Text = "Clear all"
        Me.btnClear_All.UseVisualStyleBackColor = True
        Me.btnClear_All.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(7, 12)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(63, 16)
        Me.Label6.TabIndex = 22
        Me.Label6.Text = "Find user"
        '
        'lblUserId
        '
        Me.lblUserId.AutoSize = True
        Me.lblUserId.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserId.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserId.Location = New System.Drawing.Point(7, 47)
        Me.lblUserId.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUserId.Name = "lblUserId"
        Me.lblUserId.Size = New System.Drawing.Size(158, 16)
        Me.lblUserId.TabIndex = 23
        Me.lblUserId.Text = "User ID's (Card numbers)"
        '
        'txtId
        '
        Me.txtId.Location = New System.Drawing.Point(196, 44)
        Me.txtId.MaxLength = 10
        Me.txtId.Name = "txtId"
        Me.txtId.Size = New System.Drawing.Size(130, 22)
        Me.txtId.TabIndex = 3
        '
        'lblKeycode
        '
        Me.lblKeycode.AutoSize = True
        Me.lblKeycode.BackColor = System.Drawing.SystemColors.Control
        Me.lblKeycode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKeycode.Location = New System.Drawing.Point(371, 47)
        Me.lblKeycode.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblKeycode.Name = "lblKeycode"
        Me.lblKeycode.Size = New System.Drawing.Size(87, 16)
        Me.lblKeycode.TabIndex = 25
        Me.lblKeycode.Text = "Access code"
        '
        'txtKeycode
        '
        Me.txtKeycode.Location = New System.Drawing.Point(470, 44)
        Me.txtKeycode.MaxLength = 8
        Me.txtKeycode.Name = "txtKeycode"
        Me.txtKeycode.Size = New System.Drawing.Size(130, 22)
        Me.txtKeycode.TabIndex = 4
        '
        'lblSiteCode
        '
        Me.lblSiteCode.AutoSize = True
        Me.lblSiteCode.BackColor = System.Drawing.SystemColors.Control
        Me.lblSiteCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSiteCode.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblSiteCode.Location = New System.Drawing.Point(20, 76)
        Me.lblSiteCode.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSiteCode.Name = "lblSiteCode"
        Me.lblSiteCode.Size = New System.Drawing.Size(65, 16)
        Me.lblSiteCode.TabIndex = 27
        Me.lblSiteCode.Text = "Site code"
        '
        'lblUserCode
        '
        Me.lblUserCode.AutoSize = True
        Me.lblUserCode.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserCode.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblUserCode.Location = New System.Drawing.Point(173, 76)
        Me.lblUserCode.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUserCode.Name = "lblUserCode"
        Me.lblUserCode.Size = New System.Drawing.Size(71, 16)
        Me.lblUserCode.TabIndex = 28
        Me.lblUserCode.Text = "User code"
        '
        'txtSiteCode
        '
        Me.txtSiteCode.Location = New System.Drawing.Point(115, 73)
        Me.txtSiteCode.MaxLength = 5
        Me.txtSiteCode.Name = "txtSiteCode"
        Me.txtSiteCode.Size = New System.Drawing.Size(51, 22)
        Me.txtSiteCode.TabIndex = 5
        '
        'txtUserCode
        '
        Me.txtUserCode.Location = New System.Drawing.Point(275, 73)
        Me.txtUserCode.MaxLength = 5
        Me.txtUserCode.Name = "txtUserCode"
        Me.txtUserCode.Size = New System.Drawing.Size(51, 22)
        Me.txtUserCode.TabIndex = 6
        '
        'btnReadCardID
        '
        Me.btnReadCardID.ImageList = Me.ilIkoni
        Me.btnReadCardID.Location = New System.Drawing.Point(332, 37)
        Me.btnReadCardID.Name = "btnReadCardID"
        Me.btnReadCardID.Size = New System.Drawing.Size(35, 34)
        Me.btnReadCardID.TabIndex = 29
        Me.btnReadCardID.UseVisualStyleBackColor = True
        Me.btnReadCardID.Visible = False
        '
        'tmrFindHid
        '
        Me.tmrFindHid.Interval = 3000
        '
        'lblW261
        '
        Me.lblW261.AutoSize = True
        Me.lblW261.BackColor = System.Drawing.SystemColors.Control
        Me.lblW261.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblW261.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblW261.Location = New System.Drawing.Point(20, 101)
        Me.lblW261.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblW261.Name = "lblW261"
        Me.lblW261.Size = New System.Drawing.Size(102, 16)
        Me.lblW261.TabIndex = 30
        Me.lblW261.Text = "Wiegand 26   ID"
        '
        'lblID
        '
        Me.lblID.BackColor = System.Drawing.SystemColors.Control
        Me.lblID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblID.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblID.Location = New System.Drawing.Point(133, 101)
        Me.lblID.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(94, 16)
        Me.lblID.TabIndex = 31
        Me.lblID.Text = "0"
        '
        'lblW262
        '
        Me.lblW262.AutoSize = True
        Me.lblW262.BackColor = System.Drawing.SystemColors.Control
        Me.lblW262.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblW262.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblW262.Location = New System.Drawing.Point(259, 101)
        Me.lblW262.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblW262.Name = "lblW262"
        Me.lblW262.Size = New System.Drawing.Size(65, 16)
        Me.lblW262.TabIndex = 32
        Me.lblW262.Text = "Site code"
        '
        'lblW263
        '
        Me.lblW263.AutoSize = True
        Me.lblW263.BackColor = System.Drawing.SystemColors.Control
        Me.lblW263.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblW263.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblW263.Location = New System.Drawing.Point(395, 101)
        Me.lblW263.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblW263.Name = "lblW263"
        Me.lblW263.Size = New System.Drawing.Size(71, 16)
        Me.lblW263.TabIndex = 33
        Me.lblW263.Text = "User code"
        '
        'lblSCode
        '
        Me.lblSCode.BackColor = System.Drawing.SystemColors.Control
        Me.lblSCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSCode.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblSCode.Location = New System.Drawing.Point(327, 101)
        Me.lblSCode.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSCode.Name = "lblSCode"
        Me.lblSCode.Size = New System.Drawing.Size(60, 16)
        Me.lblSCode.TabIndex = 34
        Me.lblSCode.Text = "0"
        '
        'lblUCode
        '
        Me.lblUCode.AutoSize = True
        Me.lblUCode.BackColor = System.Drawing.SystemColors.Control
        Me.lblUCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUCode.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblUCode.Location = New System.Drawing.Point(474, 101)
        Me.lblUCode.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUCode.Name = "lblUCode"
        Me.lblUCode.Size = New System.Drawing.Size(15, 16)
        Me.lblUCode.TabIndex = 35
        Me.lblUCode.Text = "0"
        '
        'btnReadCardDetails
        '
        Me.btnReadCardDetails.ImageList = Me.ilIkoni
        Me.btnReadCardDetails.Location = New System.Drawing.Point(300, 129)
        Me.btnReadCardDetails.Name = "btnReadCardDetails"
        Me.btnReadCardDetails.Size = New System.Drawing.Size(145, 34)
        Me.btnReadCardDetails.TabIndex = 37
        Me.btnReadCardDetails.Text = "Read Card Details"
        Me.btnReadCardDetails.UseVisualStyleBackColor = True
        Me.btnReadCardDetails.Visible = False
        '
        'tmrEnroll
        '
        Me.tmrEnroll.Interval = 1
        '
        'gbParameters
        '
        Me.gbParameters.Controls.Add(Me.lblUserName)
        Me.gbParameters.Controls.Add(Me.txtName)
        Me.gbParameters.Controls.Add(Me.lblUCode)
        Me.gbParameters.Controls.Add(Me.lblUserId)
        Me.gbParameters.Controls.Add(Me.lblSCode)
        Me.gbParameters.Controls.Add(Me.lblKeycode)
        Me.gbParameters.Controls.Add(Me.lblW263)
        Me.gbParameters.Controls.Add(Me.txtKeycode)
        Me.gbParameters.Controls.Add(Me.lblW262)
        Me.gbParameters.Controls.Add(Me.lblSiteCode)
        Me.gbParameters.Controls.Add(Me.btnReadCardID)
        Me.gbParameters.Controls.Add(Me.txtSiteCode)
        Me.gbParameters.Controls.Add(Me.lblID)
        Me.gbParameters.Controls.Add(Me.lblUserCode)
        Me.gbParameters.Controls.Add(Me.lblW261)
        Me.gbParameters.Controls.Add(Me.txtUserCode)
        Me.gbParameters.Controls.Add(Me.txtId)
        Me.gbParameters.Location = New System.Drawing.Point(300, -3)
        Me.gbParameters.Name = "gbParameters"
        Me.gbParameters.Size = New System.Drawing.Size(966, 125)
        Me.gbParameters.TabIndex = 38
        Me.gbParameters.TabStop = False
        '
        'gbUsersGrid
        '
        Me.gbUsersGrid.Controls.Add(Me.cboxSearchByID)
        Me.gbUsersGrid.Controls.Add(Me.lblFindByID)
        Me.gbUsersGrid.Controls.Add(Me.lblFindByName)
        Me.gbUsersGrid.Controls.Add(Me.Label6)
        Me.gbUsersGrid.Controls.Add(Me.cboxSearch)
        Me.gbUsersGrid.Controls.Add(Me.dgvUsers)
        Me.gbUsersGrid.Location = New System.Drawing.Point(2, -3)
        Me.gbUsersGrid.Name = "gbUsersGrid"
        Me.gbUsersGrid.Size = New System.Drawing.Size(292, 553)
        Me.gbUsersGrid.TabIndex = 39
        Me.gbUsersGrid.TabStop = False
        '
        'cboxSearchByID
        '
        Me.cboxSearchByID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboxSearchByID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboxSearchByID.Location = New System.Drawing.Point(6, 101)
        Me.cboxSearchByID.Name = "cboxSearchByID"
        Me.cboxSearchByID.Size = New System.Drawing.Size(280, 24)
        Me.cboxSearchByID.TabIndex = 25
        '
        'lblFindByID
        '
        Me.lblFindByID.AutoSize = True
        Me.lblFindByID.Location = New System.Drawing.Point(9, 82)
        Me.lblFindByID.Name = "lblFindByID"
        Me.lblFindByID.Size = New System.Drawing.Size(21, 16)
        Me.lblFindByID.TabIndex = 24
        Me.lblFindByID.Text = "ID"
        '
        'lblFindByName
        '
        Me.lblFindByName.AutoSize = True
        Me.lblFindByName.Location = New System.Drawing.Point(9, 36)
        Me.lblFindByName.Name = "lblFindByName"
        Me.lblFindByName.Size = New System.Drawing.Size(45, 16)
        Me.lblFindByName.TabIndex = 23
        Me.lblFindByName.Text = "Name"
        '
        'gbTabBasic
        '
        Me.gbTabBasic.BackColor = System.Drawing.SystemColors.Control
        Me.gbTabBasic.Controls.Add(Me.lblAL)
        Me.gbTabBasic.Controls.Add(Me.lblValTo)
        Me.gbTabBasic.Controls.Add(Me.lblValFrom)
        Me.gbTabBasic.Controls.Add(Me.dtpStart)
        Me.gbTabBasic.Controls.Add(Me.cbAL)
        Me.gbTabBasic.Controls.Add(Me.lblDepartment)
        Me.gbTabBasic.Controls.Add(Me.dtpEnd)
        Me.gbTabBasic.Controls.Add(Me.cbDepartment)
        Me.gbTabBasic.Location = New System.Drawing.Point(300, 163)
        Me.gbTabBasic.Name = "gbTabBasic"
        Me.gbTabBasic.Size = New System.Drawing.Size(513, 144)
        Me.gbTabBasic.TabIndex = 40
        Me.gbTabBasic.TabStop = False
        '
        'btnWebcam
        '
        Me.btnWebcam.BackColor = System.Drawing.SystemColors.Control
        Me.btnWebcam.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnWebcam.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnWebcam.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnWebcam.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnWebcam.Location = New System.Drawing.Point(356, 467)
        Me.btnWebcam.Name = "btnWebcam"
        Me.btnWebcam.Size = New System.Drawing.Size(34, 24)
        Me.btnWebcam.TabIndex = 47
        Me.btnWebcam.UseVisualStyleBackColor = True
        '
        'tmrUSB
        '
        Me.tmrUSB.Interval = 4000
        '
        'pbDesktopReader
        '
        Me.pbDesktopReader.Location = New System.Drawing.Point(457, 129)
        Me.pbDesktopReader.Name = "pbDesktopReader"
        Me.pbDesktopReader.Size = New System.Drawing.Size(53, 33)
        Me.pbDesktopReader.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbDesktopReader.TabIndex = 46
        Me.pbDesktopReader.TabStop = False
        '
        'gbReadCard
        '
        Me.gbReadCard.Controls.Add(Me.rbNXT)
        Me.gbReadCard.Controls.Add(Me.rbMIFARE)
        Me.gbReadCard.Controls.Add(Me.rbAWID)
        Me.gbReadCard.Controls.Add(Me.rbHID)
        Me.gbReadCard.Controls.Add(Me.rbEM)
        Me.gbReadCard.Location = New System.Drawing.Point(521, 122)
        Me.gbReadCard.Name = "gbReadCard"
        Me.gbReadCard.Size = New System.Drawing.Size(410, 46)
        Me.gbReadCard.TabIndex = 47
        Me.gbReadCard.TabStop = False
        Me.gbReadCard.Text = "Card type to read"
        '
        'rbNXT
        '
        Me.rbNXT.AutoSize = True
        Me.rbNXT.Location = New System.Drawing.Point(271, 23)
        Me.rbNXT.Name = "rbNXT"
        Me.rbNXT.Size = New System.Drawing.Size(53, 20)
        Me.rbNXT.TabIndex = 10
        Me.rbNXT.TabStop = True
        Me.rbNXT.Tag = "16"
        Me.rbNXT.Text = "NXT"
        Me.rbNXT.UseVisualStyleBackColor = True
        '
        'rbMIFARE
        '
        Me.rbMIFARE.AutoSize = True
        Me.rbMIFARE.Location = New System.Drawing.Point(72, 23)
        Me.rbMIFARE.Name = "rbMIFARE"
        Me.rbMIFARE.Size = New System.Drawing.Size(76, 20)
        Me.rbMIFARE.TabIndex = 9
        Me.rbMIFARE.TabStop = True
        Me.rbMIFARE.Text = "MIFARE"
        Me.rbMIFARE.UseVisualStyleBackColor = True
        '
        'rbAWID
        '
        Me.rbAWID.AutoSize = True
        Me.rbAWID.Location = New System.Drawing.Point(204, 23)
        Me.rbAWID.Name = "rbAWID"
        Me.rbAWID.Size = New System.Drawing.Size(61, 20)
        Me.rbAWID.TabIndex = 8
        Me.rbAWID.TabStop = True
        Me.rbAWID.Tag = "8"
        Me.rbAWID.Text = "AWID"
        Me.rbAWID.UseVisualStyleBackColor = True
        '
        'rbHID
        '
        Me.rbHID.AutoSize = True
        Me.rbHID.Location = New System.Drawing.Point(149, 23)
        Me.rbHID.Name = "rbHID"
        Me.rbHID.Size = New System.Drawing.Size(49, 20)
        Me.rbHID.TabIndex = 7
        Me.rbHID.TabStop = True
        Me.rbHID.Tag = "4"
        Me.rbHID.Text = "HID"
        Me.rbHID.UseVisualStyleBackColor = True
        '
        'rbEM
        '
        Me.rbEM.AutoSize = True
        Me.rbEM.Location = New System.Drawing.Point(20, 23)
        Me.rbEM.Name = "rbEM"
        Me.rbEM.Size = New System.Drawing.Size(46, 20)
        Me.rbEM.TabIndex = 6
        Me.rbEM.TabStop = True
        Me.rbEM.Tag = "1"
        Me.rbEM.Text = "EM"
        Me.rbEM.UseVisualStyleBackColor = True
        '
        'toolTipX
        '
        Me.toolTipX.AutoPopDelay = 5000
        Me.toolTipX.InitialDelay = 100
        Me.toolTipX.ReshowDelay = 100
        '
        'sfdSaveImage
        '
        Me.sfdSaveImage.DefaultExt = "jpg"
        Me.sfdSaveImage.Filter = "Image Files (*.JPG)|*.jpg;*"
        Me.sfdSaveImage.SupportMultiDottedExtensions = True
        '
        'btnClearFilters
        '
        Me.btnClearFilters.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnClearFilters.BackColor = System.Drawing.SystemColors.Control
        Me.btnClearFilters.Enabled = False
        Me.btnClearFilters.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.btnClearFilters.FlatAppearance.BorderSize = 3
        Me.btnClearFilters.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnClearFilters.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnClearFilters.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnClearFilters.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnClearFilters.Location = New System.Drawing.Point(178, 575)
        Me.btnClearFilters.Margin = New System.Windows.Forms.Padding(4, 4, 4, 10)
        Me.btnClearFilters.Name = "btnClearFilters"
        Me.btnClearFilters.Size = New System.Drawing.Size(115, 41)
        Me.btnClearFilters.TabIndex = 50
        Me.btnClearFilters.Tag = ""
        Me.btnClearFilters.Text = "Clear filters"
        Me.btnClearFilters.UseVisualStyleBackColor = True
        '
        'btnFilter
        '
        Me.btnFilter.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnFilter.BackColor = System.Drawing.SystemColors.Control
        Me.btnFilter.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.btnFilter.FlatAppearance.BorderSize = 3
        Me.btnFilter.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnFilter.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnFilter.Location = New System.Drawing.Point(8, 575)
        Me.btnFilter.Margin = New System.Windows.Forms.Padding(4, 4, 4, 10)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(115, 41)
        Me.btnFilter.TabIndex = 49
        Me.btnFilter.Tag = ""
        Me.btnFilter.Text = "Filter"
        Me.btnFilter.UseVisualStyleBackColor = True
        '
        'frmUsers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1277, 619)
        Me.Controls.Add(Me.btnClearFilters)
        Me.Controls.Add(Me.btnFilter)
        Me.Controls.Add(Me.btnWebcam)
        Me.Controls.Add(Me.gbReadCard)
        Me.Controls.Add(Me.pbDesktopReader)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.btnUnsetFoto)
        Me.Controls.Add(Me.btnReadCardDetails)
        Me.Controls.Add(Me.gbTabBiometry)
        Me.Controls.Add(Me.picFoto)
        Me.Controls.Add(Me.gbTabBasic)
        Me.Controls.Add(Me.gbUsersGrid)
        Me.Controls.Add(Me.btnSetFoto)
        Me.Controls.Add(Me.gbParameters)
        Me.Controls.Add(Me.btnClear_All)
        Me.Controls.Add(Me.btnSelect_All)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnChange)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUsers"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Users"
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsImage.ResumeLayout(False)
        Me.gbTabBiometry.ResumeLayout(False)
        Me.gbTabBiometry.PerformLayout()
        Me.cmsFinger.ResumeLayout(False)
        CType(Me.picHands, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbParameters.ResumeLayout(False)
        Me.gbParameters.PerformLayout()
        Me.gbUsersGrid.ResumeLayout(False)
        Me.gbUsersGrid.PerformLayout()
        Me.gbTabBasic.ResumeLayout(False)
        Me.gbTabBasic.PerformLayout()
        CType(Me.pbDesktopReader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbReadCard.ResumeLayout(False)
        Me.gbReadCard.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
