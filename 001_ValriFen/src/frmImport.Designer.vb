<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImport))
        Me.gbSelection = New System.Windows.Forms.GroupBox()
        Me.chbFingers = New System.Windows.Forms.CheckBox()
        Me.chbSiteUserCode = New System.Windows.Forms.CheckBox()
        Me.chbUserCode = New System.Windows.Forms.CheckBox()
        Me.chbName = New System.Windows.Forms.CheckBox()
        Me.chbID = New System.Windows.Forms.CheckBox()
        Me.chbKey_Code = New System.Windows.Forms.CheckBox()
        Me.chbDepartment = New System.Windows.Forms.CheckBox()
        Me.chbAccessLevel = New System.Windows.Forms.CheckBox()
        Me.chbStart = New System.Windows.Forms.CheckBox()
        Me.chbStop = New System.Windows.Forms.CheckBox()
        Me.dgvUsers = New System.Windows.Forms.DataGridView()
        Me.dgvDepartments = New System.Windows.Forms.DataGridView()
        Me.dgvAccessLevels = New System.Windows.Forms.DataGridView()
        Me.btnCheckData = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.pbUsers = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbButtons = New System.Windows.Forms.GroupBox()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.tabImport = New System.Windows.Forms.TabControl()
        Me.tabSelection = New System.Windows.Forms.TabPage()
        Me.tabDefaults = New System.Windows.Forms.TabPage()
        Me.gbDefaults = New System.Windows.Forms.GroupBox()
        Me.gbAutoID = New System.Windows.Forms.GroupBox()
        Me.txtAutoID = New System.Windows.Forms.TextBox()
        Me.lblStartFrom = New System.Windows.Forms.Label()
        Me.chbAutoAssignID = New System.Windows.Forms.CheckBox()
        Me.lblDefaultsDescription = New System.Windows.Forms.Label()
        Me.lblID = New System.Windows.Forms.Label()
        Me.dtpEnd = New System.Windows.Forms.DateTimePicker()
        Me.cbDepartment = New System.Windows.Forms.ComboBox()
        Me.lblValidUntil = New System.Windows.Forms.Label()
        Me.lblDepartment = New System.Windows.Forms.Label()
        Me.dtpStart = New System.Windows.Forms.DateTimePicker()
        Me.lblAccessLevel = New System.Windows.Forms.Label()
        Me.lblValidFrom = New System.Windows.Forms.Label()
        Me.cbAccessLevel = New System.Windows.Forms.ComboBox()
        Me.gbSelection.SuspendLayout()
        CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvDepartments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvAccessLevels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbButtons.SuspendLayout()
        Me.tabImport.SuspendLayout()
        Me.tabSelection.SuspendLayout()
        Me.tabDefaults.SuspendLayout()
        Me.gbDefaults.SuspendLayout()
        Me.gbAutoID.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbSelection
        '
        Me.gbSelection.Controls.Add(Me.chbFingers)
        Me.gbSelection.Controls.Add(Me.chbSiteUserCode)
        Me.gbSelection.Controls.Add(Me.chbUserCode)
        Me.gbSelection.Controls.Add(Me.chbName)
        Me.gbSelection.Controls.Add(Me.chbID)
        Me.gbSelection.Controls.Add(Me.chbKey_Code)
        Me.gbSelection.Controls.Add(Me.chbDepartment)
        Me.gbSelection.Controls.Add(Me.chbAccessLevel)
        Me.gbSelection.Controls.Add(Me.chbStart)
        Me.gbSelection.Controls.Add(Me.chbStop)
        Me.gbSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbSelection.Location = New System.Drawing.Point(3, 3)
        Me.gbSelection.Name = "gbSelection"
        Me.gbSelection.Size = New System.Drawing.Size(393, 354)
        Me.gbSelection.TabIndex = 0
        Me.gbSelection.TabStop = False
        '
        'chbFingers
        '
        Me.chbFingers.AutoSize = True
        Me.chbFingers.Enabled = False
        Me.chbFingers.Location = New System.Drawing.Point(6, 321)
        Me.chbFingers.Name = "chbFingers"
        Me.chbFingers.Size = New System.Drawing.Size(73, 17)
        Me.chbFingers.TabIndex = 52
        Me.chbFingers.Tag = "Fingers"
        Me.chbFingers.Text = "FINGERS"
        Me.chbFingers.UseVisualStyleBackColor = True
        '
        'chbSiteUserCode
        '
        Me.chbSiteUserCode.AutoSize = True
        Me.chbSiteUserCode.Enabled = False
        Me.chbSiteUserCode.Location = New System.Drawing.Point(7, 135)
        Me.chbSiteUserCode.Name = "chbSiteUserCode"
        Me.chbSiteUserCode.Size = New System.Drawing.Size(100, 17)
        Me.chbSiteUserCode.TabIndex = 51
        Me.chbSiteUserCode.Tag = "Site Code"
        Me.chbSiteUserCode.Text = "Site+User Code"
        Me.chbSiteUserCode.UseVisualStyleBackColor = True
        '
        'chbUserCode
        '
        Me.chbUserCode.AutoSize = True
        Me.chbUserCode.Enabled = False
        Me.chbUserCode.Location = New System.Drawing.Point(206, 322)
        Me.chbUserCode.Name = "chbUserCode"
        Me.chbUserCode.Size = New System.Drawing.Size(175, 17)
        Me.chbUserCode.TabIndex = 50
        Me.chbUserCode.Tag = "User Code"
        Me.chbUserCode.Text = "User Code-NE SE PRIKAZUVA"
        Me.chbUserCode.UseVisualStyleBackColor = True
        Me.chbUserCode.Visible = False
        '
        'chbName
        '
        Me.chbName.AutoSize = True
        Me.chbName.Location = New System.Drawing.Point(6, 20)
        Me.chbName.Name = "chbName"
        Me.chbName.Size = New System.Drawing.Size(48, 17)
        Me.chbName.TabIndex = 49
        Me.chbName.Tag = "User"
        Me.chbName.Text = "User"
        Me.chbName.UseVisualStyleBackColor = True
        '
        'chbID
        '
        Me.chbID.AutoSize = True
        Me.chbID.Enabled = False
        Me.chbID.Location = New System.Drawing.Point(6, 112)
        Me.chbID.Name = "chbID"
        Me.chbID.Size = New System.Drawing.Size(37, 17)
        Me.chbID.TabIndex = 48
        Me.chbID.Tag = "ID"
        Me.chbID.Text = "ID"
        Me.chbID.UseVisualStyleBackColor = True
        '
        'chbKey_Code
        '
        Me.chbKey_Code.AutoSize = True
        Me.chbKey_Code.Enabled = False
        Me.chbKey_Code.Location = New System.Drawing.Point(6, 158)
        Me.chbKey_Code.Name = "chbKey_Code"
        Me.chbKey_Code.Size = New System.Drawing.Size(72, 17)
        Me.chbKey_Code.TabIndex = 47
        Me.chbKey_Code.Tag = "Key Code"
        Me.chbKey_Code.Text = "Key Code"
        Me.chbKey_Code.UseVisualStyleBackColor = True
        '
        'chbDepartment
        '
        Me.chbDepartment.AutoSize = True
        Me.chbDepartment.Location = New System.Drawing.Point(6, 43)
        Me.chbDepartment.Name = "chbDepartment"
        Me.chbDepartment.Size = New System.Drawing.Size(81, 17)
        Me.chbDepartment.TabIndex = 46
        Me.chbDepartment.Tag = "Department"
        Me.chbDepartment.Text = "Department"
        Me.chbDepartment.UseVisualStyleBackColor = True
        '
        'chbAccessLevel
        '
        Me.chbAccessLevel.AutoSize = True
        Me.chbAccessLevel.Location = New System.Drawing.Point(6, 66)
        Me.chbAccessLevel.Name = "chbAccessLevel"
        Me.chbAccessLevel.Size = New System.Drawing.Size(90, 17)
        Me.chbAccessLevel.TabIndex = 45
        Me.chbAccessLevel.Tag = "Access Level"
        Me.chbAccessLevel.Text = "Access Level"
        Me.chbAccessLevel.UseVisualStyleBackColor = True
        '
        'chbStart
        '
        Me.chbStart.AutoSize = True
        Me.chbStart.Enabled = False
        Me.chbStart.Location = New System.Drawing.Point(7, 181)
        Me.chbStart.Name = "chbStart"
        Me.chbStart.Size = New System.Drawing.Size(75, 17)
        Me.chbStart.TabIndex = 43
        Me.chbStart.Tag = "Valid From"
        Me.chbStart.Text = "Valid From"
        Me.chbStart.UseVisualStyleBackColor = True
        '
        'chbStop
        '
        Me.chbStop.AutoSize = True
        Me.chbStop.Enabled = False
        Me.chbStop.Location = New System.Drawing.Point(7, 204)
        Me.chbStop.Name = "chbStop"
        Me.chbStop.Size = New System.Drawing.Size(73, 17)
        Me.chbStop.TabIndex = 42
        Me.chbStop.Tag = "Valid Until"
        Me.chbStop.Text = "Valid Until"
        Me.chbStop.UseVisualStyleBackColor = True
        '
        'dgvUsers
        '
        Me.dgvUsers.AllowUserToAddRows = False
        Me.dgvUsers.AllowUserToDeleteRows = False
        Me.dgvUsers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvUsers.Location = New System.Drawing.Point(424, 22)
        Me.dgvUsers.Name = "dgvUsers"
        Me.dgvUsers.ReadOnly = True
        Me.dgvUsers.RowHeadersVisible = False
        Me.dgvUsers.Size = New System.Drawing.Size(393, 333)
        Me.dgvUsers.TabIndex = 2
        '
        'dgvDepartments
        '
        Me.dgvDepartments.AllowUserToAddRows = False
        Me.dgvDepartments.AllowUserToDeleteRows = False
        Me.dgvDepartments.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvDepartments.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDepartments.Location = New System.Drawing.Point(13, 394)
        Me.dgvDepartments.Name = "dgvDepartments"
        Me.dgvDepartments.ReadOnly = True
        Me.dgvDepartments.RowHeadersVisible = False
        Me.dgvDepartments.Size = New System.Drawing.Size(398, 157)
        Me.dgvDepartments.TabIndex = 3
        '
        'dgvAccessLevels
        '
        Me.dgvAccessLevels.AllowUserToAddRows = False
        Me.dgvAccessLevels.AllowUserToDeleteRows = False
        Me.dgvAccessLevels.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvAccessLevels.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvAccessLevels.Location = New System.Drawing.Point(424, 394)
        Me.dgvAccessLevels.Name = "dgvAccessLevels"
        Me.dgvAccessLevels.ReadOnly = True
        Me.dgvAccessLevels.RowHeadersVisible = False
        Me.dgvAccessLevels.Size = New System.Drawing.Size(386, 157)
        Me.dgvAccessLevels.TabIndex = 5
        '
        'btnCheckData
        '
        Me.btnCheckData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCheckData.Location = New System.Drawing.Point(209, 10)
        Me.btnCheckData.Name = "btnCheckData"
        Me.btnCheckData.Size = New System.Drawing.Size(140, 40)
        Me.btnCheckData.TabIndex = 6
        Me.btnCheckData.Text = "Check Data"
        Me.btnCheckData.UseVisualStyleBackColor = True
        '
        'btnImport
        '
        Me.btnImport.Enabled = False
        Me.btnImport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImport.Location = New System.Drawing.Point(415, 10)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(140, 40)
        Me.btnImport.TabIndex = 10
        Me.btnImport.Text = "Import"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'pbUsers
        '
        Me.pbUsers.Location = New System.Drawing.Point(424, 363)
        Me.pbUsers.Name = "pbUsers"
        Me.pbUsers.Size = New System.Drawing.Size(393, 23)
        Me.pbUsers.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(364, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 20)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = ">>>"
        '
        'gbButtons
        '
        Me.gbButtons.Controls.Add(Me.btnReset)
        Me.gbButtons.Controls.Add(Me.btnCheckData)
        Me.gbButtons.Controls.Add(Me.Label1)
        Me.gbButtons.Controls.Add(Me.btnImport)
        Me.gbButtons.Location = New System.Drawing.Point(11, 557)
        Me.gbButtons.Name = "gbButtons"
        Me.gbButtons.Size = New System.Drawing.Size(805, 55)
        Me.gbButtons.TabIndex = 13
        Me.gbButtons.TabStop = False
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(714, 19)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(75, 23)
        Me.btnReset.TabIndex = 13
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'tabImport
        '
        Me.tabImport.Controls.Add(Me.tabSelection)
        Me.tabImport.Controls.Add(Me.tabDefaults)
        Me.tabImport.Location = New System.Drawing.Point(11, 2)
        Me.tabImport.Name = "tabImport"
        Me.tabImport.SelectedIndex = 0
        Me.tabImport.Size = New System.Drawing.Size(407, 386)
        Me.tabImport.TabIndex = 14
        '
        'tabSelection
        '
        Me.tabSelection.Controls.Add(Me.gbSelection)
        Me.tabSelection.Location = New System.Drawing.Point(4, 22)
        Me.tabSelection.Name = "tabSelection"
        Me.tabSelection.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSelection.Size = New System.Drawing.Size(399, 360)
        Me.tabSelection.TabIndex = 0
        Me.tabSelection.Text = "Import Selection"
        Me.tabSelection.UseVisualStyleBackColor = True
        '
        'tabDefaults
        '
        Me.tabDefaults.Controls.Add(Me.gbDefaults)
        Me.tabDefaults.Location = New System.Drawing.Point(4, 22)
        Me.tabDefaults.Name = "tabDefaults"
        Me.tabDefaults.Padding = New System.Windows.Forms.Padding(3)
        Me.tabDefaults.Size = New System.Drawing.Size(399, 360)
        Me.tabDefaults.TabIndex = 1
        Me.tabDefaults.Text = "Defaults"
        Me.tabDefaults.UseVisualStyleBackColor = True
        '
        'gbDefaults
        '
        Me.gbDefaults.Controls.Add(Me.gbAutoID)
        Me.gbDefaults.Controls.Add(Me.lblDefaultsDescription)
        Me.gbDefaults.Controls.Add(Me.lblID)
        Me.gbDefaults.Controls.Add(Me.dtpEnd)
        Me.gbDefaults.Controls.Add(Me.cbDepartment)
        Me.gbDefaults.Controls.Add(Me.lblValidUntil)
        Me.gbDefaults.Controls.Add(Me.lblDepartment)
        Me.gbDefaults.Controls.Add(Me.dtpStart)
        Me.gbDefaults.Controls.Add(Me.lblAccessLevel)
        Me.gbDefaults.Controls.Add(Me.lblValidFrom)
        Me.gbDefaults.Controls.Add(Me.cbAccessLevel)
        Me.gbDefaults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbDefaults.Location = New System.Drawing.Point(3, 3)
        Me.gbDefaults.Name = "gbDefaults"
        Me.gbDefaults.Size = New System.Drawing.Size(393, 354)
        Me.gbDefaults.TabIndex = 13
        Me.gbDefaults.TabStop = False
        '
        'gbAutoID
        '
        Me.gbAutoID.Controls.Add(Me.txtAutoID)
        Me.gbAutoID.Controls.Add(Me.lblStartFrom)
        Me.gbAutoID.Controls.Add(Me.chbAutoAssignID)
        Me.gbAutoID.Location = New System.Drawing.Point(179, 218)
        Me.gbAutoID.Name = "gbAutoID"
        Me.gbAutoID.Size = New System.Drawing.Size(211, 73)
        Me.gbAutoID.TabIndex = 13
        Me.gbAutoID.TabStop = False
        '
        'txtAutoID
        '
        Me.txtAutoID.Location = New System.Drawing.Point(97, 42)
        Me.txtAutoID.Name = "txtAutoID"
        Me.txtAutoID.Size = New System.Drawing.Size(108, 20)
        Me.txtAutoID.TabIndex = 2
        Me.txtAutoID.Text = "100000"
        Me.txtAutoID.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblStartFrom
        '
        Me.lblStartFrom.AutoSize = True
        Me.lblStartFrom.Location = New System.Drawing.Point(6, 45)
        Me.lblStartFrom.Name = "lblStartFrom"
        Me.lblStartFrom.Size = New System.Drawing.Size(55, 13)
        Me.lblStartFrom.TabIndex = 1
        Me.lblStartFrom.Text = "Start from:"
        '
        'chbAutoAssignID
        '
        Me.chbAutoAssignID.AutoSize = True
        Me.chbAutoAssignID.Location = New System.Drawing.Point(6, 14)
        Me.chbAutoAssignID.Name = "chbAutoAssignID"
        Me.chbAutoAssignID.Size = New System.Drawing.Size(95, 17)
        Me.chbAutoAssignID.TabIndex = 0
        Me.chbAutoAssignID.Text = "Auto assign ID"
        Me.chbAutoAssignID.UseVisualStyleBackColor = True
        '
        'lblDefaultsDescription
        '
        Me.lblDefaultsDescription.AutoSize = True
        Me.lblDefaultsDescription.Location = New System.Drawing.Point(6, 16)
        Me.lblDefaultsDescription.Name = "lblDefaultsDescription"
        Me.lblDefaultsDescription.Size = New System.Drawing.Size(294, 13)
        Me.lblDefaultsDescription.TabIndex = 2
        Me.lblDefaultsDescription.Text = "Choose default values for blank fields in the Excel document."
        '
        'lblID
        '
        Me.lblID.AutoSize = True
        Me.lblID.Location = New System.Drawing.Point(8, 233)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(18, 13)
        Me.lblID.TabIndex = 12
        Me.lblID.Text = "ID"
        '
        'dtpEnd
        '
        Me.dtpEnd.Location = New System.Drawing.Point(179, 192)
        Me.dtpEnd.MaxDate = New Date(2099, 12, 31, 0, 0, 0, 0)
        Me.dtpEnd.MinDate = New Date(2010, 1, 1, 0, 0, 0, 0)
        Me.dtpEnd.Name = "dtpEnd"
        Me.dtpEnd.Size = New System.Drawing.Size(165, 20)
        Me.dtpEnd.TabIndex = 11
        Me.dtpEnd.Value = New Date(2010, 1, 1, 0, 0, 0, 0)
        '
        'cbDepartment
        '
        Me.cbDepartment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDepartment.FormattingEnabled = True
        Me.cbDepartment.Location = New System.Drawing.Point(179, 66)
        Me.cbDepartment.Name = "cbDepartment"
        Me.cbDepartment.Size = New System.Drawing.Size(211, 21)
        Me.cbDepartment.TabIndex = 1
        '
        'lblValidUntil
        '
        Me.lblValidUntil.AutoSize = True
        Me.lblValidUntil.Location = New System.Drawing.Point(6, 198)
        Me.lblValidUntil.Name = "lblValidUntil"
        Me.lblValidUntil.Size = New System.Drawing.Size(54, 13)
        Me.lblValidUntil.TabIndex = 10
        Me.lblValidUntil.Text = "Valid Until"
        '
        'lblDepartment
        '
        Me.lblDepartment.AutoSize = True
        Me.lblDepartment.Location = New System.Drawing.Point(6, 69)
        Me.lblDepartment.Name = "lblDepartment"
        Me.lblDepartment.Size = New System.Drawing.Size(62, 13)
        Me.lblDepartment.TabIndex = 3
        Me.lblDepartment.Text = "Department"
        '
        'dtpStart
        '
        Me.dtpStart.Location = New System.Drawing.Point(179, 160)
        Me.dtpStart.MaxDate = New Date(2099, 12, 31, 0, 0, 0, 0)
        Me.dtpStart.MinDate = New Date(2010, 1, 1, 0, 0, 0, 0)
        Me.dtpStart.Name = "dtpStart"
        Me.dtpStart.Size = New System.Drawing.Size(165, 20)
        Me.dtpStart.TabIndex = 9
        '
        'lblAccessLevel
        '
        Me.lblAccessLevel.AutoSize = True
        Me.lblAccessLevel.Location = New System.Drawing.Point(6, 100)
        Me.lblAccessLevel.Name = "lblAccessLevel"
        Me.lblAccessLevel.Size = New System.Drawing.Size(71, 13)
        Me.lblAccessLevel.TabIndex = 4
        Me.lblAccessLevel.Text = "Access Level"
        '
        'lblValidFrom
        '
        Me.lblValidFrom.AutoSize = True
        Me.lblValidFrom.Location = New System.Drawing.Point(8, 166)
        Me.lblValidFrom.Name = "lblValidFrom"
        Me.lblValidFrom.Size = New System.Drawing.Size(56, 13)
        Me.lblValidFrom.TabIndex = 8
        Me.lblValidFrom.Text = "Valid From"
        '
        'cbAccessLevel
        '
        Me.cbAccessLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAccessLevel.FormattingEnabled = True
        Me.cbAccessLevel.Location = New System.Drawing.Point(179, 97)
        Me.cbAccessLevel.Name = "cbAccessLevel"
        Me.cbAccessLevel.Size = New System.Drawing.Size(211, 21)
        Me.cbAccessLevel.TabIndex = 5
        '
        'frmImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(814, 621)
        Me.Controls.Add(Me.tabImport)
        Me.Controls.Add(Me.gbButtons)
        Me.Controls.Add(Me.pbUsers)
        Me.Controls.Add(Me.dgvAccessLevels)
        Me.Controls.Add(Me.dgvDepartments)
        Me.Controls.Add(Me.dgvUsers)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(830, 660)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(830, 660)
        Me.Name = "frmImport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import"
        Me.gbSelection.ResumeLayout(False)
        Me.gbSelection.PerformLayout()
        CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvDepartments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvAccessLevels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbButtons.ResumeLayout(False)
        Me.gbButtons.PerformLayout()
        Me.tabImport.ResumeLayout(False)
        Me.tabSelection.ResumeLayout(False)
        Me.tabDefaults.ResumeLayout(False)
        Me.gbDefaults.ResumeLayout(False)
        Me.gbDefaults.PerformLayout()
        Me.gbAutoID.ResumeLayout(False)
        Me.gbAutoID.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbSelection As System.Windows.Forms.GroupBox
    Friend WithEvents chbStart As System.Windows.Forms.CheckBox
    Friend WithEvents chbStop As System.Windows.Forms.CheckBox
    Friend WithEvents chbName As System.Windows.Forms.CheckBox
    Friend WithEvents chbID As System.Windows.Forms.CheckBox
    Friend WithEvents chbKey_Code As System.Windows.Forms.CheckBox
    Friend WithEvents chbDepartment As System.Windows.Forms.CheckBox
    Friend WithEvents chbAccessLevel As System.Windows.Forms.CheckBox
    Friend WithEvents dgvUsers As System.Windows.Forms.DataGridView
    Friend WithEvents dgvDepartments As System.Windows.Forms.DataGridView
    Friend WithEvents dgvAccessLevels As System.Windows.Forms.DataGridView
    Friend WithEvents btnCheckData As System.Windows.Forms.Button
    Friend WithEvents chbSiteUserCode As System.Windows.Forms.CheckBox
    Friend WithEvents chbUserCode As System.Windows.Forms.CheckBox
    Friend WithEvents chbFingers As System.Windows.Forms.CheckBox
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents pbUsers As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents gbButtons As System.Windows.Forms.GroupBox
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents tabImport As System.Windows.Forms.TabControl
    Friend WithEvents tabSelection As System.Windows.Forms.TabPage
    Friend WithEvents tabDefaults As System.Windows.Forms.TabPage
    Friend WithEvents lblDefaultsDescription As System.Windows.Forms.Label
    Friend WithEvents cbDepartment As System.Windows.Forms.ComboBox
    Friend WithEvents chbAutoAssignID As System.Windows.Forms.CheckBox
    Friend WithEvents cbAccessLevel As System.Windows.Forms.ComboBox
    Friend WithEvents lblAccessLevel As System.Windows.Forms.Label
    Friend WithEvents lblDepartment As System.Windows.Forms.Label
    Friend WithEvents dtpEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblValidUntil As System.Windows.Forms.Label
    Friend WithEvents dtpStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblValidFrom As System.Windows.Forms.Label
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents gbDefaults As System.Windows.Forms.GroupBox
    Friend WithEvents gbAutoID As System.Windows.Forms.GroupBox
    Friend WithEvents txtAutoID As System.Windows.Forms.TextBox
    Friend WithEvents lblStartFrom As System.Windows.Forms.Label
End Class
