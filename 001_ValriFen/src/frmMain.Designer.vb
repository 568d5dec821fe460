Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.scLeft = New System.Windows.Forms.SplitContainer()
        Me.tvSystem = New System.Windows.Forms.TreeView()
        Me.ilIkoni = New System.Windows.Forms.ImageList(Me.components)
        Me.tvUsers = New System.Windows.Forms.TreeView()
        Me.scMain = New System.Windows.Forms.SplitContainer()
        Me.dgvEvents = New System.Windows.Forms.DataGridView()
        Me.Time = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Network = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Controller = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Reader = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Door = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Event1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.User = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Key = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Slika = New System.Windows.Forms.DataGridViewImageColumn()
        Me.EventsLeft = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Operator_PCName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsReaderItem = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiReaderItemProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiReader_Online = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiReader_Firmware_Update = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiReader_Read_Properties = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiReader_Send_Configuration = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCalibrate = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiMemoryStatus = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDeleteAllFingerprints = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiUploadUsersToReader = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDeletePendingUpdatesReader = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDeleteExpiredUsersFromReader = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiReaderDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsPortals = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiAddPortal = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSearchPortals = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRefreshOnlineStatus = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiClear_Events = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiMaska = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiStyle = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbShadow = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbShadowNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbShadowSmall = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbShadowMedium = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbShadowBold = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiWiegand = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSystem_Parameters = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiImportExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiExcelTemplate = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiClientParameters = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiPendingUpdates = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiServers = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRestartServer = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiBiometry = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiMemoryStatusMainMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDeleteExpiredUsersFromAllReaders = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiUploadAllUsersToAllReaders = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiBackup = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCreateBackup = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRestoreBackup = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiLanguage = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiEnglish = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiItalian = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSpanish = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDuch = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiFrench = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiGerman = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiMakedonski = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCeski = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiPolski = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiPortugal = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiChinese = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiContents = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiAboutPROS = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiServerName = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiConnectToServer = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDisconnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsPortal = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiAddReader = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiEditPortal = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDeletePortal = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSearchControllers = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiPortal_Firmware_Uppdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.ssStatus = New System.Windows.Forms.StatusStrip()
        Me.tsslLogin = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tssEventsConnected = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tssConnectedClients = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tssPendingUpdates = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pbLoadingTables = New System.Windows.Forms.ToolStripProgressBar()
        Me.cmsOperators = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiOperatorsAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsOperator = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiOperatorProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiChangeOperatorPassword = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDeleteOperator = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsAccessLevels = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiAccessLevelAddAL = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsAccessLevel = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiALProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiALDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsDepartments = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiDepartments_Add = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsDepartment = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiDepartment_Edit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDepartment_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.VisualStyler1 = New SkinSoft.VisualStyler.VisualStyler(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        CType(Me.scLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scLeft.Panel1.SuspendLayout()
        Me.scLeft.Panel2.SuspendLayout()
        Me.scLeft.SuspendLayout()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        CType(Me.dgvEvents, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsReaderItem.SuspendLayout()
        Me.cmsPortals.SuspendLayout()
        Me.mnuMain.SuspendLayout()
        Me.cmsPortal.SuspendLayout()
        Me.ssStatus.SuspendLayout()
        Me.cmsOperators.SuspendLayout()
        Me.cmsOperator.SuspendLayout()
        Me.cmsAccessLevels.SuspendLayout()
        Me.cmsAccessLevel.SuspendLayout()
        Me.cmsDepartments.SuspendLayout()
        Me.cmsDepartment.SuspendLayout()
        CType(Me.VisualStyler1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'scLeft
        '
        Me.scLeft.BackColor = System.Drawing.SystemColors.Control
        Me.scLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scLeft.Location = New System.Drawing.Point(0, 0)
        Me.scLeft.Name = "scLeft"
        Me.scLeft.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scLeft.Panel1
        '
        Me.scLeft.Panel1.Controls.Add(Me.tvSystem)
        Me.scLeft.Panel1.Margin = New System.Windows.Forms.Padding(3)
        '
        'scLeft.Panel2
        '
        Me.scLeft.Panel2.BackColor = System.Drawing.Color.LightGray
        Me.scLeft.Panel2.Controls.Add(Me.tvUsers)
        Me.scLeft.Panel2.Margin = New System.Windows.Forms.Padding(3)
        Me.scLeft.Size = New System.Drawing.Size(274, 315)
        Me.scLeft.SplitterDistance = 212
        Me.scLeft.SplitterWidth = 3
        Me.scLeft.TabIndex = 0
        '
        'tvSystem
        '
        Me.tvSystem.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tvSystem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvSystem.Enabled = False
        Me.tvSystem.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tvSystem.ForeColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.tvSystem.HideSelection = False
        Me.tvSystem.ImageIndex = 0
        Me.tvSystem.ImageList = Me.ilIkoni
        Me.tvSystem.Location = New System.Drawing.Point(0, 0)
        Me.tvSystem.Name = "tvSystem"
        Me.tvSystem.SelectedImageIndex = 0
        Me.tvSystem.ShowNodeToolTips = True
        Me.tvSystem.Size = New System.Drawing.Size(274, 212)
        Me.tvSystem.TabIndex = 0
        '
        'ilIkoni
        '
        Me.ilIkoni.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilIkoni.ImageSize = New System.Drawing.Size(24, 24)
        Me.ilIkoni.TransparentColor = System.Drawing.Color.Transparent
        '
        'tvUsers
        '
        Me.tvUsers.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tvUsers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvUsers.Enabled = False
        Me.tvUsers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.tvUsers.ForeColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.tvUsers.ImageIndex = 0
        Me.tvUsers.ImageList = Me.ilIkoni
        Me.tvUsers.Location = New System.Drawing.Point(0, 0)
        Me.tvUsers.Name = "tvUsers"
        Me.tvUsers.SelectedImageIndex = 0
        Me.tvUsers.Size = New System.Drawing.Size(274, 100)
        Me.tvUsers.TabIndex = 0
        '
        'scMain
        '
        Me.scMain.BackColor = System.Drawing.SystemColors.Control
        Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMain.Location = New System.Drawing.Point(0, 24)
        Me.scMain.Name = "scMain"
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.scLeft)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.dgvEvents)
        Me.scMain.Size = New System.Drawing.Size(1000, 315)
        Me.scMain.SplitterDistance = 274
        Me.scMain.SplitterWidth = 3
        Me.scMain.TabIndex = 1
        '
        'dgvEvents
        '
        Me.dgvEvents.AllowUserToAddRows = False
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.Black
        Me.dgvEvents.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvEvents.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgvEvents.BackgroundColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvEvents.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvEvents.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvEvents.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Time, Me.Network, Me.Controller, Me.Reader, Me.Door, Me.Event1, Me.User, Me.Key, Me.Slika, Me.EventsLeft, Me.Operator_PCName})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvEvents.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgvEvents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvEvents.Location = New System.Drawing.Point(0, 0)
        Me.dgvEvents.Name = "dgvEvents"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvEvents.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvEvents.RowHeadersVisible = False
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvEvents.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.dgvEvents.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvEvents.Size = New System.Drawing.Size(723, 315)
        Me.dgvEvents.TabIndex = 0
        '
        'Time
        '
        Me.Time.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Time.DefaultCellStyle = DataGridViewCellStyle6
        Me.Time.HeaderText = "Time"
        Me.Time.MinimumWidth = 100
        Me.Time.Name = "Time"
        Me.Time.ReadOnly = True
        '
        'Network
        '
        Me.Network.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Network.DefaultCellStyle = DataGridViewCellStyle7
        Me.Network.HeaderText = "Portal"
        Me.Network.MinimumWidth = 50
        Me.Network.Name = "Network"
        Me.Network.ReadOnly = True
        '
        'Controller
        '
        Me.Controller.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Controller.DefaultCellStyle = DataGridViewCellStyle8
        Me.Controller.HeaderText = "Controller"
        Me.Controller.MinimumWidth = 50
        Me.Controller.Name = "Controller"
        Me.Controller.ReadOnly = True
        '
        'Reader
        '
        Me.Reader.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Reader.DefaultCellStyle = DataGridViewCellStyle9
        Me.Reader.HeaderText = "Reader"
        Me.Reader.MinimumWidth = 50
        Me.Reader.Name = "Reader"
        Me.Reader.ReadOnly = True
        '
        'Door
        '
        Me.Door.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Door.DefaultCellStyle = DataGridViewCellStyle10
        Me.Door.HeaderText = "Door"
        Me.Door.MinimumWidth = 50
        Me.Door.Name = "Door"
        Me.Door.ReadOnly = True
        '
        'Event1
        '
        Me.Event1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Event1.DefaultCellStyle = DataGridViewCellStyle11
        Me.Event1.HeaderText = "Event"
        Me.Event1.MinimumWidth = 150
        Me.Event1.Name = "Event1"
        Me.Event1.ReadOnly = True
        Me.Event1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'User
        '
        Me.User.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.User.DefaultCellStyle = DataGridViewCellStyle12
        Me.User.HeaderText = "User"
        Me.User.MinimumWidth = 150
        Me.User.Name = "User"
        Me.User.ReadOnly = True
        '
        'Key
        '
        Me.Key.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Key.DefaultCellStyle = DataGridViewCellStyle13
        Me.Key.HeaderText = "Key"
        Me.Key.MinimumWidth = 50
        Me.Key.Name = "Key"
        Me.Key.ReadOnly = True
        '
        'Slika
        '
        Me.Slika.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Slika.HeaderText = "Image"
        Me.Slika.MinimumWidth = 30
        Me.Slika.Name = "Slika"
        Me.Slika.ReadOnly = True
        '
        'EventsLeft
        '
        Me.EventsLeft.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.EventsLeft.DefaultCellStyle = DataGridViewCellStyle14
        Me.EventsLeft.HeaderText = "Events #"
        Me.EventsLeft.MinimumWidth = 20
        Me.EventsLeft.Name = "EventsLeft"
        Me.EventsLeft.ReadOnly = True
        '
        'Operator_PCName
        '
        Me.Operator_PCName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Operator_PCName.DefaultCellStyle = DataGridViewCellStyle15
        Me.Operator_PCName.HeaderText = "Operator"
        Me.Operator_PCName.MinimumWidth = 150
        Me.Operator_PCName.Name = "Operator_PCName"
        Me.Operator_PCName.ReadOnly = True
        '
        'cmsReaderItem
        '
        Me.cmsReaderItem.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiReaderItemProperties, Me.tsmiReader_Online, Me.tsmiReader_Firmware_Update, Me.tsmiReader_Read_Properties, Me.tsmiReader_Send_Configuration, Me.tsmiCalibrate, Me.tsmiMemoryStatus, Me.tsmiDeleteAllFingerprints, Me.tsmiUploadUsersToReader, Me.tsmiDeletePendingUpdatesReader, Me.tsmiDeleteExpiredUsersFromReader, Me.tsmiReaderDelete})
        Me.cmsReaderItem.Name = "cmsControllerItems"
        Me.cmsReaderItem.Size = New System.Drawing.Size(244, 268)
        '
        'tsmiReaderItemProperties
        '
        Me.tsmiReaderItemProperties.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiReaderItemProperties.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiReaderItemProperties.Image = My.Resources.Resources.Setup
        Me.tsmiReaderItemProperties.Name = "tsmiReaderItemProperties"
        Me.tsmiReaderItemProperties.Size = New System.Drawing.Size(243, 22)
        Me.tsmiReaderItemProperties.Text = "Properties"
        '
        'tsmiReader_Online
        '
        Me.tsmiReader_Online.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiReader_Online.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiReader_Online.Image = My.Resources.Resources.Check_Online
        Me.tsmiReader_Online.Name = "tsmiReader_Online"
        Me.tsmiReader_Online.Size = New System.Drawing.Size(243, 22)
        Me.tsmiReader_Online.Text = "Check version"
        '
        'tsmiReader_Firmware_Update
        '
        Me.tsmiReader_Firmware_Update.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiReader_Firmware_Update.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiReader_Firmware_Update.Image = My.Resources.Resources.Firmware_Uppgrade
        Me.tsmiReader_Firmware_Update.Name = "tsmiReader_Firmware_Update"
        Me.tsmiReader_Firmware_Update.Size = New System.Drawing.Size(243, 22)
        Me.tsmiReader_Firmware_Update.Text = "Firmware update"
        '
        'tsmiReader_Read_Properties
        '
        Me.tsmiReader_Read_Properties.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiReader_Read_Properties.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiReader_Read_Properties.Image = My.Resources.Resources.Check_Status
        Me.tsmiReader_Read_Properties.Name = "tsmiReader_Read_Properties"
        Me.tsmiReader_Read_Properties.Size = New System.Drawing.Size(243, 22)
        Me.tsmiReader_Read_Properties.Text = "Get settings"
        '
        'tsmiReader_Send_Configuration
        '
        Me.tsmiReader_Send_Configuration.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiReader_Send_Configuration.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiReader_Send_Configuration.Image = My.Resources.Resources.Send
        Me.tsmiReader_Send_Configuration.Name = "tsmiReader_Send_Configuration"
        Me.tsmiReader_Send_Configuration.Size = New System.Drawing.Size(243, 22)
        Me.tsmiReader_Send_Configuration.Text = "Send configuration"
        '
        'tsmiCalibrate
        '
        Me.tsmiCalibrate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiCalibrate.Image = My.Resources.Resources.imageCalibrate
        Me.tsmiCalibrate.Name = "tsmiCalibrate"
        Me.tsmiCalibrate.Size = New System.Drawing.Size(243, 22)
        Me.tsmiCalibrate.Text = "Calibrate"
        '
        'tsmiMemoryStatus
        '
        Me.tsmiMemoryStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiMemoryStatus.Image = My.Resources.Resources.Pie
        Me.tsmiMemoryStatus.Name = "tsmiMemoryStatus"
        Me.tsmiMemoryStatus.Size = New System.Drawing.Size(243, 22)
        Me.tsmiMemoryStatus.Text = "Memory status"
        '
        'tsmiDeleteAllFingerprints
        '
        Me.tsmiDeleteAllFingerprints.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiDeleteAllFingerprints.Image = My.Resources.Resources.Delete
        Me.tsmiDeleteAllFingerprints.Name = "tsmiDeleteAllFingerprints"
        Me.tsmiDeleteAllFingerprints.Size = New System.Drawing.Size(243, 22)
        Me.tsmiDeleteAllFingerprints.Text = "Delete All users from reader"
        '
        'tsmiUploadUsersToReader
        '
        Me.tsmiUploadUsersToReader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiUploadUsersToReader.Image = My.Resources.Resources.users_upload
        Me.tsmiUploadUsersToReader.Name = "tsmiUploadUsersToReader"
        Me.tsmiUploadUsersToReader.Size = New System.Drawing.Size(243, 22)
        Me.tsmiUploadUsersToReader.Text = "Upload All users to reader"
        '
        'tsmiDeletePendingUpdatesReader
        '
        Me.tsmiDeletePendingUpdatesReader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiDeletePendingUpdatesReader.Image = CType(resources.GetObject("tsmiDeletePendingUpdatesReader.Image"), System.Drawing.Image)
        Me.tsmiDeletePendingUpdatesReader.Name = "tsmiDeletePendingUpdatesReader"
        Me.tsmiDeletePendingUpdatesReader.Size = New System.Drawing.Size(243, 22)
        Me.tsmiDeletePendingUpdatesReader.Text = "Delete pending updates"
        '
        'tsmiDeleteExpiredUsersFromReader
        '
        Me.tsmiDeleteExpiredUsersFromReader.Image = My.Resources.Resources.users_expired
        Me.tsmiDeleteExpiredUsersFromReader.Name = "tsmiDeleteExpiredUsersFromReader"
        Me.tsmiDeleteExpiredUsersFromReader.Size = New System.Drawing.Size(243, 22)
        Me.tsmiDeleteExpiredUsersFromReader.Text = "Delete Expired users from reader"
        '
        'tsmiReaderDelete
        '
        Me.tsmiReaderDelete.Name = "tsmiReaderDelete"
        Me.tsmiReaderDelete.Size = New System.Drawing.Size(243, 22)
        Me.tsmiReaderDelete.Text = "Delete reader"
        '
        'cmsPortals
        '
        Me.cmsPortals.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAddPortal, Me.tsmiSearchPortals, Me.tsmiRefreshOnlineStatus})
        Me.cmsPortals.Name = "cmsSites"
        Me.cmsPortals.Size = New System.Drawing.Size(197, 70)
        '
        'tsmiAddPortal
        '
        Me.tsmiAddPortal.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiAddPortal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiAddPortal.Image = My.Resources.Resources.Portal_Ad
        Me.tsmiAddPortal.Name = "tsmiAddPortal"
        Me.tsmiAddPortal.Size = New System.Drawing.Size(196, 22)
        Me.tsmiAddPortal.Text = "Add Portal"
        '
        'tsmiSearchPortals
        '
        Me.tsmiSearchPortals.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiSearchPortals.Image = My.Resources.Resources.Search_Devices
        Me.tsmiSearchPortals.Name = "tsmiSearchPortals"
        Me.tsmiSearchPortals.Size = New System.Drawing.Size(196, 22)
        Me.tsmiSearchPortals.Text = "Search Network Portals"
        '
        'tsmiRefreshOnlineStatus
        '
        Me.tsmiRefreshOnlineStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiRefreshOnlineStatus.Image = My.Resources.Resources.refresh_Icon
        Me.tsmiRefreshOnlineStatus.Name = "tsmiRefreshOnlineStatus"
        Me.tsmiRefreshOnlineStatus.Size = New System.Drawing.Size(196, 22)
        Me.tsmiRefreshOnlineStatus.Text = "Refresh Online status"
        '
        'mnuMain
        '
        Me.mnuMain.BackColor = System.Drawing.SystemColors.Control
        Me.mnuMain.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuView, Me.mnuSettings, Me.tsmiBiometry, Me.tsmiBackup, Me.tsmiLanguage, Me.tsmiHelp, Me.tsmiServerName, Me.tsmiConnectToServer, Me.tsmiDisconnect})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(1000, 24)
        Me.mnuMain.TabIndex = 0
        Me.mnuMain.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.BackColor = System.Drawing.SystemColors.Control
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiExit})
        Me.mnuFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(59, 20)
        Me.mnuFile.Text = "&Program"
        '
        'tsmiExit
        '
        Me.tsmiExit.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiExit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiExit.Name = "tsmiExit"
        Me.tsmiExit.Size = New System.Drawing.Size(92, 22)
        Me.tsmiExit.Text = "E&xit"
        '
        'mnuView
        '
        Me.mnuView.BackColor = System.Drawing.SystemColors.Control
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiClear_Events, Me.tsmiMaska})
        Me.mnuView.ForeColor = System.Drawing.SystemColors.ControlText
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(41, 20)
        Me.mnuView.Text = "&View"
        '
        'tsmiClear_Events
        '
        Me.tsmiClear_Events.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiClear_Events.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsmiClear_Events.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiClear_Events.Image = My.Resources.Resources.Clear_Events
        Me.tsmiClear_Events.Name = "tsmiClear_Events"
        Me.tsmiClear_Events.Size = New System.Drawing.Size(157, 22)
        Me.tsmiClear_Events.Text = "Clear event table"
        '
        'tsmiMaska
        '
        Me.tsmiMaska.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiStyle, Me.tbShadow})
        Me.tsmiMaska.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiMaska.Name = "tsmiMaska"
        Me.tsmiMaska.Size = New System.Drawing.Size(157, 22)
        Me.tsmiMaska.Text = "Appearance"
        '
        'tsmiStyle
        '
        Me.tsmiStyle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiStyle.Name = "tsmiStyle"
        Me.tsmiStyle.Size = New System.Drawing.Size(139, 22)
        Me.tsmiStyle.Text = "Style"
        '
        'tbShadow
        '
        Me.tbShadow.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbShadowNone, Me.tbShadowSmall, Me.tbShadowMedium, Me.tbShadowBold})
        Me.tbShadow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tbShadow.Name = "tbShadow"
        Me.tbShadow.Size = New System.Drawing.Size(139, 22)
        Me.tbShadow.Text = "Shadow Style"
        '
        'tbShadowNone
        '
        Me.tbShadowNone.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tbShadowNone.Name = "tbShadowNone"
        Me.tbShadowNone.Size = New System.Drawing.Size(110, 22)
        Me.tbShadowNone.Tag = "0"
        Me.tbShadowNone.Text = "None"
        '
        'tbShadowSmall
        '
        Me.tbShadowSmall.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tbShadowSmall.Name = "tbShadowSmall"
        Me.tbShadowSmall.Size = New System.Drawing.Size(110, 22)
        Me.tbShadowSmall.Tag = "1"
        Me.tbShadowSmall.Text = "Small"
        '
        'tbShadowMedium
        '
        Me.tbShadowMedium.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tbShadowMedium.Name = "tbShadowMedium"
        Me.tbShadowMedium.Size = New System.Drawing.Size(110, 22)
        Me.tbShadowMedium.Tag = "2"
        Me.tbShadowMedium.Text = "Medium"
        '
        'tbShadowBold
        '
        Me.tbShadowBold.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tbShadowBold.Name = "tbShadowBold"
        Me.tbShadowBold.Size = New System.Drawing.Size(110, 22)
        Me.tbShadowBold.Tag = "3"
        Me.tbShadowBold.Text = "Bold"
        '
        'mnuSettings
        '
        Me.mnuSettings.BackColor = System.Drawing.SystemColors.Control
        Me.mnuSettings.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiWiegand, Me.tsmiSystem_Parameters, Me.tsmiImportExport, Me.tsmiClientParameters, Me.tsmiPendingUpdates, Me.tsmiServers, Me.tsmiRestartServer})
        Me.mnuSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.mnuSettings.Name = "mnuSettings"
        Me.mnuSettings.Size = New System.Drawing.Size(58, 20)
        Me.mnuSettings.Text = "&Settings"
        '
        'tsmiWiegand
        '
        Me.tsmiWiegand.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiWiegand.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiWiegand.Image = My.Resources.Resources.Wiegand
        Me.tsmiWiegand.Name = "tsmiWiegand"
        Me.tsmiWiegand.Size = New System.Drawing.Size(167, 22)
        Me.tsmiWiegand.Text = "Wiegand"
        '
        'tsmiSystem_Parameters
        '
        Me.tsmiSystem_Parameters.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiSystem_Parameters.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiSystem_Parameters.Image = My.Resources.Resources.System_param
        Me.tsmiSystem_Parameters.Name = "tsmiSystem_Parameters"
        Me.tsmiSystem_Parameters.Size = New System.Drawing.Size(167, 22)
        Me.tsmiSystem_Parameters.Text = "System parameters"
        '
        'tsmiImportExport
        '
        Me.tsmiImportExport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiImport, Me.tsmiExport, Me.tsmiExcelTemplate})
        Me.tsmiImportExport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiImportExport.Image = My.Resources.Resources.refresh_Icon
        Me.tsmiImportExport.Name = "tsmiImportExport"
        Me.tsmiImportExport.Size = New System.Drawing.Size(167, 22)
        Me.tsmiImportExport.Text = "Import/Export"
        '
        'tsmiImport
        '
        Me.tsmiImport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiImport.Image = My.Resources.Resources.import
        Me.tsmiImport.Name = "tsmiImport"
        Me.tsmiImport.Size = New System.Drawing.Size(182, 22)
        Me.tsmiImport.Text = "Import"
        '
        'tsmiExport
        '
        Me.tsmiExport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiExport.Image = My.Resources.Resources.export
        Me.tsmiExport.Name = "tsmiExport"
        Me.tsmiExport.Size = New System.Drawing.Size(182, 22)
        Me.tsmiExport.Text = "Export"
        '
        'tsmiExcelTemplate
        '
        Me.tsmiExcelTemplate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiExcelTemplate.Image = My.Resources.Resources.excel_icon
        Me.tsmiExcelTemplate.Name = "tsmiExcelTemplate"
        Me.tsmiExcelTemplate.Size = New System.Drawing.Size(182, 22)
        Me.tsmiExcelTemplate.Text = "Create Excel Template"
        '
        'tsmiClientParameters
        '
        Me.tsmiClientParameters.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiClientParameters.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiClientParameters.Image = My.Resources.Resources.Setup
        Me.tsmiClientParameters.Name = "tsmiClientParameters"
        Me.tsmiClientParameters.Size = New System.Drawing.Size(167, 22)
        Me.tsmiClientParameters.Text = "Client parameters"
        '
        'tsmiPendingUpdates
        '
        Me.tsmiPendingUpdates.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiPendingUpdates.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiPendingUpdates.Image = CType(resources.GetObject("tsmiPendingUpdates.Image"), System.Drawing.Image)
        Me.tsmiPendingUpdates.Name = "tsmiPendingUpdates"
        Me.tsmiPendingUpdates.Size = New System.Drawing.Size(167, 22)
        Me.tsmiPendingUpdates.Text = "Pending updates"
        '
        'tsmiServers
        '
        Me.tsmiServers.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiServers.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiServers.Image = My.Resources.Resources.Server_Icon
        Me.tsmiServers.Name = "tsmiServers"
        Me.tsmiServers.Size = New System.Drawing.Size(167, 22)
        Me.tsmiServers.Text = "Servers"
        '
        'tsmiRestartServer
        '
        Me.tsmiRestartServer.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiRestartServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiRestartServer.Image = CType(resources.GetObject("tsmiRestartServer.Image"), System.Drawing.Image)
        Me.tsmiRestartServer.Name = "tsmiRestartServer"
        Me.tsmiRestartServer.Size = New System.Drawing.Size(167, 22)
        Me.tsmiRestartServer.Text = "Restart Server"
        '
        'tsmiBiometry
        '
        Me.tsmiBiometry.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiMemoryStatusMainMenu, Me.tsmiDeleteExpiredUsersFromAllReaders, Me.tsmiUploadAllUsersToAllReaders})
        Me.tsmiBiometry.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiBiometry.Name = "tsmiBiometry"
        Me.tsmiBiometry.Size = New System.Drawing.Size(61, 20)
        Me.tsmiBiometry.Text = "&Biometry"
        '
        'tsmiMemoryStatusMainMenu
        '
        Me.tsmiMemoryStatusMainMenu.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiMemoryStatusMainMenu.Image = My.Resources.Resources.Pie
        Me.tsmiMemoryStatusMainMenu.Name = "tsmiMemoryStatusMainMenu"
        Me.tsmiMemoryStatusMainMenu.Size = New System.Drawing.Size(255, 22)
        Me.tsmiMemoryStatusMainMenu.Text = "Memory status"
        '
        'tsmiDeleteExpiredUsersFromAllReaders
        '
        Me.tsmiDeleteExpiredUsersFromAllReaders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiDeleteExpiredUsersFromAllReaders.Image = My.Resources.Resources.users_expired
        Me.tsmiDeleteExpiredUsersFromAllReaders.Name = "tsmiDeleteExpiredUsersFromAllReaders"
        Me.tsmiDeleteExpiredUsersFromAllReaders.Size = New System.Drawing.Size(255, 22)
        Me.tsmiDeleteExpiredUsersFromAllReaders.Text = "Delete Expired Users from all Readers"
        '
        'tsmiUploadAllUsersToAllReaders
        '
        Me.tsmiUploadAllUsersToAllReaders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiUploadAllUsersToAllReaders.Image = My.Resources.Resources.users_upload
        Me.tsmiUploadAllUsersToAllReaders.Name = "tsmiUploadAllUsersToAllReaders"
        Me.tsmiUploadAllUsersToAllReaders.Size = New System.Drawing.Size(255, 22)
        Me.tsmiUploadAllUsersToAllReaders.Text = "Upload all users to all readers"
        '
        'tsmiBackup
        '
        Me.tsmiBackup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiCreateBackup, Me.tsmiRestoreBackup})
        Me.tsmiBackup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiBackup.Name = "tsmiBackup"
        Me.tsmiBackup.Size = New System.Drawing.Size(72, 20)
        Me.tsmiBackup.Text = "tsmiBackup"
        '
        'tsmiCreateBackup
        '
        Me.tsmiCreateBackup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiCreateBackup.Name = "tsmiCreateBackup"
        Me.tsmiCreateBackup.Size = New System.Drawing.Size(165, 22)
        Me.tsmiCreateBackup.Text = "tsmiCreateBackup"
        '
        'tsmiRestoreBackup
        '
        Me.tsmiRestoreBackup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiRestoreBackup.Name = "tsmiRestoreBackup"
        Me.tsmiRestoreBackup.Size = New System.Drawing.Size(165, 22)
        Me.tsmiRestoreBackup.Text = "tsmiRestoreBackup"
        '
        'tsmiLanguage
        '
        Me.tsmiLanguage.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiEnglish, Me.tsmiItalian, Me.tsmiSpanish, Me.tsmiDuch, Me.tsmiFrench, Me.tsmiGerman, Me.tsmiMakedonski, Me.tsmiCeski, Me.tsmiPolski, Me.tsmiPortugal, Me.tsmiChinese})
        Me.tsmiLanguage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiLanguage.Name = "tsmiLanguage"
        Me.tsmiLanguage.Size = New System.Drawing.Size(52, 20)
        Me.tsmiLanguage.Text = "English"
        '
        'tsmiEnglish
        '
        Me.tsmiEnglish.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiEnglish.Image = My.Resources.Resources.gb
        Me.tsmiEnglish.Name = "tsmiEnglish"
        Me.tsmiEnglish.Size = New System.Drawing.Size(136, 22)
        Me.tsmiEnglish.Tag = "1"
        Me.tsmiEnglish.Text = "English"
        '
        'tsmiItalian
        '
        Me.tsmiItalian.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiItalian.Image = My.Resources.Resources.it
        Me.tsmiItalian.Name = "tsmiItalian"
        Me.tsmiItalian.Size = New System.Drawing.Size(136, 22)
        Me.tsmiItalian.Tag = "2"
        Me.tsmiItalian.Text = "Italiano"
        '
        'tsmiSpanish
        '
        Me.tsmiSpanish.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiSpanish.Image = My.Resources.Resources.es
        Me.tsmiSpanish.Name = "tsmiSpanish"
        Me.tsmiSpanish.Size = New System.Drawing.Size(136, 22)
        Me.tsmiSpanish.Tag = "3"
        Me.tsmiSpanish.Text = "Español"
        '
        'tsmiDuch
        '
        Me.tsmiDuch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiDuch.Image = My.Resources.Resources.nl
        Me.tsmiDuch.Name = "tsmiDuch"
        Me.tsmiDuch.Size = New System.Drawing.Size(136, 22)
        Me.tsmiDuch.Tag = "4"
        Me.tsmiDuch.Text = "Nederlands"
        '
        'tsmiFrench
        '
        Me.tsmiFrench.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiFrench.Image = My.Resources.Resources.fr
        Me.tsmiFrench.Name = "tsmiFrench"
        Me.tsmiFrench.Size = New System.Drawing.Size(136, 22)
        Me.tsmiFrench.Tag = "5"
        Me.tsmiFrench.Text = "Français"
        '
        'tsmiGerman
        '
        Me.tsmiGerman.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiGerman.Image = My.Resources.Resources.de
        Me.tsmiGerman.Name = "tsmiGerman"
        Me.tsmiGerman.ShowShortcutKeys = False
        Me.tsmiGerman.Size = New System.Drawing.Size(136, 22)
        Me.tsmiGerman.Tag = "6"
        Me.tsmiGerman.Text = "Deutsch"
        '
        'tsmiMakedonski
        '
        Me.tsmiMakedonski.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiMakedonski.Image = My.Resources.Resources.mk
        Me.tsmiMakedonski.Name = "tsmiMakedonski"
        Me.tsmiMakedonski.Size = New System.Drawing.Size(136, 22)
        Me.tsmiMakedonski.Tag = "7"
        Me.tsmiMakedonski.Text = "Македонски"
        '
        'tsmiCeski
        '
        Me.tsmiCeski.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiCeski.Image = My.Resources.Resources.cz
        Me.tsmiCeski.Name = "tsmiCeski"
        Me.tsmiCeski.Size = New System.Drawing.Size(136, 22)
        Me.tsmiCeski.Tag = "8"
        Me.tsmiCeski.Text = "Český"
        '
        'tsmiPolski
        '
        Me.tsmiPolski.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiPolski.Image = My.Resources.Resources.pl
        Me.tsmiPolski.Name = "tsmiPolski"
        Me.tsmiPolski.Size = New System.Drawing.Size(136, 22)
        Me.tsmiPolski.Tag = "9"
        Me.tsmiPolski.Text = "Polski"
        '
        'tsmiPortugal
        '
        Me.tsmiPortugal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiPortugal.Image = My.Resources.Resources.pt
        Me.tsmiPortugal.Name = "tsmiPortugal"
        Me.tsmiPortugal.Size = New System.Drawing.Size(136, 22)
        Me.tsmiPortugal.Tag = "10"
        Me.tsmiPortugal.Text = "Português"
        '
        'tsmiChinese
        '
        Me.tsmiChinese.Image = My.Resources.Resources.zh
        Me.tsmiChinese.Name = "tsmiChinese"
        Me.tsmiChinese.Size = New System.Drawing.Size(136, 22)
        Me.tsmiChinese.Tag = "11"
        Me.tsmiChinese.Text = "Chinese"
        '
        'tsmiHelp
        '
        Me.tsmiHelp.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiContents, Me.tsmiAboutPROS})
        Me.tsmiHelp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiHelp.Name = "tsmiHelp"
        Me.tsmiHelp.Size = New System.Drawing.Size(40, 20)
        Me.tsmiHelp.Text = "&Help"
        '
        'tsmiContents
        '
        Me.tsmiContents.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiContents.Name = "tsmiContents"
        Me.tsmiContents.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.tsmiContents.Size = New System.Drawing.Size(137, 22)
        Me.tsmiContents.Text = "Contents"
        '
        'tsmiAboutPROS
        '
        Me.tsmiAboutPROS.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiAboutPROS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiAboutPROS.Name = "tsmiAboutPROS"
        Me.tsmiAboutPROS.Size = New System.Drawing.Size(137, 22)
        Me.tsmiAboutPROS.Text = "About"
        '
        'tsmiServerName
        '
        Me.tsmiServerName.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsmiServerName.Image = My.Resources.Resources.Server_Icon
        Me.tsmiServerName.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsmiServerName.Name = "tsmiServerName"
        Me.tsmiServerName.Padding = New System.Windows.Forms.Padding(10, 0, 15, 0)
        Me.tsmiServerName.Size = New System.Drawing.Size(119, 20)
        Me.tsmiServerName.Text = "No Server Set"
        '
        'tsmiConnectToServer
        '
        Me.tsmiConnectToServer.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsmiConnectToServer.Image = My.Resources.Resources.tsmiConnectToServerPic
        Me.tsmiConnectToServer.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsmiConnectToServer.Name = "tsmiConnectToServer"
        Me.tsmiConnectToServer.Size = New System.Drawing.Size(90, 20)
        Me.tsmiConnectToServer.Text = "Connect To"
        Me.tsmiConnectToServer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tsmiConnectToServer.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'tsmiDisconnect
        '
        Me.tsmiDisconnect.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsmiDisconnect.Enabled = False
        Me.tsmiDisconnect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiDisconnect.Image = My.Resources.Resources.Iskluci
        Me.tsmiDisconnect.Name = "tsmiDisconnect"
        Me.tsmiDisconnect.Size = New System.Drawing.Size(87, 20)
        Me.tsmiDisconnect.Text = "Disconnect"
        '
        'cmsPortal
        '
        Me.cmsPortal.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAddReader, Me.tsmiEditPortal, Me.tsmiDeletePortal, Me.tsmiSearchControllers, Me.tsmiPortal_Firmware_Uppdate})
        Me.cmsPortal.Name = "cmsSite"
        Me.cmsPortal.Size = New System.Drawing.Size(165, 114)
        '
        'tsmiAddReader
        '
        Me.tsmiAddReader.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiAddReader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiAddReader.Name = "tsmiAddReader"
        Me.tsmiAddReader.Size = New System.Drawing.Size(164, 22)
        Me.tsmiAddReader.Text = "Add Reader"
        '
        'tsmiEditPortal
        '
        Me.tsmiEditPortal.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiEditPortal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiEditPortal.Image = My.Resources.Resources.Setup
        Me.tsmiEditPortal.Name = "tsmiEditPortal"
        Me.tsmiEditPortal.Size = New System.Drawing.Size(164, 22)
        Me.tsmiEditPortal.Text = "Properties"
        '
        'tsmiDeletePortal
        '
        Me.tsmiDeletePortal.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiDeletePortal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiDeletePortal.Image = My.Resources.Resources.Portal_Delete
        Me.tsmiDeletePortal.Name = "tsmiDeletePortal"
        Me.tsmiDeletePortal.Size = New System.Drawing.Size(164, 22)
        Me.tsmiDeletePortal.Text = "Delete Portal"
        '
        'tsmiSearchControllers
        '
        Me.tsmiSearchControllers.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiSearchControllers.Image = My.Resources.Resources.Search_Devices
        Me.tsmiSearchControllers.Name = "tsmiSearchControllers"
        Me.tsmiSearchControllers.Size = New System.Drawing.Size(164, 22)
        Me.tsmiSearchControllers.Text = "Search devices"
        '
        'tsmiPortal_Firmware_Uppdate
        '
        Me.tsmiPortal_Firmware_Uppdate.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiPortal_Firmware_Uppdate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiPortal_Firmware_Uppdate.Image = My.Resources.Resources.Firmware_Uppgrade
        Me.tsmiPortal_Firmware_Uppdate.Name = "tsmiPortal_Firmware_Uppdate"
        Me.tsmiPortal_Firmware_Uppdate.Size = New System.Drawing.Size(164, 22)
        Me.tsmiPortal_Firmware_Uppdate.Text = "Firmware Update"
        '
        'ssStatus
        '
        Me.ssStatus.BackColor = System.Drawing.SystemColors.Control
        Me.ssStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslLogin, Me.tssEventsConnected, Me.tssConnectedClients, Me.tssPendingUpdates, Me.pbLoadingTables})
        Me.ssStatus.Location = New System.Drawing.Point(0, 339)
        Me.ssStatus.Name = "ssStatus"
        Me.ssStatus.Size = New System.Drawing.Size(1000, 30)
        Me.ssStatus.TabIndex = 4
        Me.ssStatus.Tag = "XC"
        '
        'tsslLogin
        '
        Me.tsslLogin.BackColor = System.Drawing.SystemColors.Control
        Me.tsslLogin.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslLogin.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsslLogin.Image = My.Resources.Resources.PROS
        Me.tsslLogin.Name = "tsslLogin"
        Me.tsslLogin.Padding = New System.Windows.Forms.Padding(0, 0, 20, 0)
        Me.tsslLogin.Size = New System.Drawing.Size(36, 25)
        '
        'tssEventsConnected
        '
        Me.tssEventsConnected.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tssEventsConnected.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tssEventsConnected.Name = "tssEventsConnected"
        Me.tssEventsConnected.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.tssEventsConnected.Size = New System.Drawing.Size(57, 25)
        Me.tssEventsConnected.Text = ":"
        '
        'tssConnectedClients
        '
        Me.tssConnectedClients.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.tssConnectedClients.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tssConnectedClients.Name = "tssConnectedClients"
        Me.tssConnectedClients.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.tssConnectedClients.Size = New System.Drawing.Size(57, 25)
        Me.tssConnectedClients.Text = ":"
        '
        'tssPendingUpdates
        '
        Me.tssPendingUpdates.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.tssPendingUpdates.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tssPendingUpdates.Name = "tssPendingUpdates"
        Me.tssPendingUpdates.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.tssPendingUpdates.Size = New System.Drawing.Size(57, 25)
        Me.tssPendingUpdates.Tag = ""
        Me.tssPendingUpdates.Text = ":"
        '
        'pbLoadingTables
        '
        Me.pbLoadingTables.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.pbLoadingTables.Name = "pbLoadingTables"
        Me.pbLoadingTables.Size = New System.Drawing.Size(300, 24)
        '
        'cmsOperators
        '
        Me.cmsOperators.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiOperatorsAdd})
        Me.cmsOperators.Name = "cmsOperators"
        Me.cmsOperators.Size = New System.Drawing.Size(145, 26)
        '
        'tsmiOperatorsAdd
        '
        Me.tsmiOperatorsAdd.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiOperatorsAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiOperatorsAdd.Image = My.Resources.Resources.Ad_Operator
        Me.tsmiOperatorsAdd.Name = "tsmiOperatorsAdd"
        Me.tsmiOperatorsAdd.Size = New System.Drawing.Size(144, 22)
        Me.tsmiOperatorsAdd.Text = "Add operator"
        '
        'cmsOperator
        '
        Me.cmsOperator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiOperatorProperties, Me.tsmiChangeOperatorPassword, Me.tsmiDeleteOperator})
        Me.cmsOperator.Name = "cmsOperator"
        Me.cmsOperator.Size = New System.Drawing.Size(169, 70)
        '
        'tsmiOperatorProperties
        '
        Me.tsmiOperatorProperties.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiOperatorProperties.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiOperatorProperties.Image = My.Resources.Resources.Setup
        Me.tsmiOperatorProperties.Name = "tsmiOperatorProperties"
        Me.tsmiOperatorProperties.Size = New System.Drawing.Size(168, 22)
        Me.tsmiOperatorProperties.Text = "Properties"
        '
        'tsmiChangeOperatorPassword
        '
        Me.tsmiChangeOperatorPassword.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiChangeOperatorPassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiChangeOperatorPassword.Image = My.Resources.Resources.Change_Password
        Me.tsmiChangeOperatorPassword.Name = "tsmiChangeOperatorPassword"
        Me.tsmiChangeOperatorPassword.Size = New System.Drawing.Size(168, 22)
        Me.tsmiChangeOperatorPassword.Text = "Change password"
        '
        'tsmiDeleteOperator
        '
        Me.tsmiDeleteOperator.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiDeleteOperator.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiDeleteOperator.Image = My.Resources.Resources.Delete
        Me.tsmiDeleteOperator.Name = "tsmiDeleteOperator"
        Me.tsmiDeleteOperator.Size = New System.Drawing.Size(168, 22)
        Me.tsmiDeleteOperator.Text = "Delete"
        '
        'cmsAccessLevels
        '
        Me.cmsAccessLevels.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAccessLevelAddAL})
        Me.cmsAccessLevels.Name = "cmsUserGroups"
        Me.cmsAccessLevels.Size = New System.Drawing.Size(188, 26)
        '
        'tsmiAccessLevelAddAL
        '
        Me.tsmiAccessLevelAddAL.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiAccessLevelAddAL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiAccessLevelAddAL.Image = My.Resources.Resources.Access_Level_Add
        Me.tsmiAccessLevelAddAL.Name = "tsmiAccessLevelAddAL"
        Me.tsmiAccessLevelAddAL.Size = New System.Drawing.Size(187, 22)
        Me.tsmiAccessLevelAddAL.Text = "Add new Access level"
        '
        'cmsAccessLevel
        '
        Me.cmsAccessLevel.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiALProperties, Me.tsmiALDelete})
        Me.cmsAccessLevel.Name = "cmsUserGroup"
        Me.cmsAccessLevel.Size = New System.Drawing.Size(128, 48)
        '
        'tsmiALProperties
        '
        Me.tsmiALProperties.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiALProperties.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiALProperties.Image = My.Resources.Resources.Setup
        Me.tsmiALProperties.Name = "tsmiALProperties"
        Me.tsmiALProperties.Size = New System.Drawing.Size(127, 22)
        Me.tsmiALProperties.Text = "Properties"
        '
        'tsmiALDelete
        '
        Me.tsmiALDelete.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiALDelete.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiALDelete.Image = My.Resources.Resources.Delete
        Me.tsmiALDelete.Name = "tsmiALDelete"
        Me.tsmiALDelete.Size = New System.Drawing.Size(127, 22)
        Me.tsmiALDelete.Text = "Delete"
        '
        'cmsDepartments
        '
        Me.cmsDepartments.BackColor = System.Drawing.Color.DarkGray
        Me.cmsDepartments.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiDepartments_Add})
        Me.cmsDepartments.Name = "cmsDepartments"
        Me.cmsDepartments.Size = New System.Drawing.Size(122, 26)
        '
        'tsmiDepartments_Add
        '
        Me.tsmiDepartments_Add.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiDepartments_Add.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsmiDepartments_Add.Name = "tsmiDepartments_Add"
        Me.tsmiDepartments_Add.Size = New System.Drawing.Size(121, 22)
        Me.tsmiDepartments_Add.Text = "Add new"
        '
        'cmsDepartment
        '
        Me.cmsDepartment.BackColor = System.Drawing.Color.DarkGray
        Me.cmsDepartment.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiDepartment_Edit, Me.tsmiDepartment_Delete})
        Me.cmsDepartment.Name = "cmsDepartment"
        Me.cmsDepartment.Size = New System.Drawing.Size(108, 48)
        '
        'tsmiDepartment_Edit
        '
        Me.tsmiDepartment_Edit.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiDepartment_Edit.Image = My.Resources.Resources.Setup
        Me.tsmiDepartment_Edit.Name = "tsmiDepartment_Edit"
        Me.tsmiDepartment_Edit.Size = New System.Drawing.Size(107, 22)
        Me.tsmiDepartment_Edit.Text = "Edit"
        '
        'tsmiDepartment_Delete
        '
        Me.tsmiDepartment_Delete.BackColor = System.Drawing.SystemColors.Control
        Me.tsmiDepartment_Delete.Image = My.Resources.Resources.Delete
        Me.tsmiDepartment_Delete.Name = "tsmiDepartment_Delete"
        Me.tsmiDepartment_Delete.Size = New System.Drawing.Size(107, 22)
        Me.tsmiDepartment_Delete.Text = "Delete"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(32, 19)
        '
        'VisualStyler1
        '
        Me.VisualStyler1.HostForm = Me
        Me.VisualStyler1.License = CType(resources.GetObject("VisualStyler1.License"), SkinSoft.VisualStyler.Licensing.VisualStylerLicense)
        Me.VisualStyler1.LoadVisualStyle("Office2010 (Blue).vssf")
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1000, 369)
        Me.Controls.Add(Me.scMain)
        Me.Controls.Add(Me.mnuMain)
        Me.Controls.Add(Me.ssStatus)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "frmMain"
        Me.Text = "   "
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.scLeft.Panel1.ResumeLayout(False)
        Me.scLeft.Panel2.ResumeLayout(False)
        CType(Me.scLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scLeft.ResumeLayout(False)
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel2.ResumeLayout(False)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        CType(Me.dgvEvents, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsReaderItem.ResumeLayout(False)
        Me.cmsPortals.ResumeLayout(False)
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.cmsPortal.ResumeLayout(False)
        Me.ssStatus.ResumeLayout(False)
        Me.ssStatus.PerformLayout()
        Me.cmsOperators.ResumeLayout(False)
        Me.cmsOperator.ResumeLayout(False)
        Me.cmsAccessLevels.ResumeLayout(False)
        Me.cmsAccessLevel.ResumeLayout(False)
        Me.cmsDepartments.ResumeLayout(False)
        Me.cmsDepartment.ResumeLayout(False)
        CType(Me.VisualStyler1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
