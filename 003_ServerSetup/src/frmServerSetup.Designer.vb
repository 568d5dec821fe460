<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmServerSetup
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
        Me.rbAccessDB = New System.Windows.Forms.RadioButton()
        Me.rbSQLDB = New System.Windows.Forms.RadioButton()
        Me.pnlSQL = New System.Windows.Forms.Panel()
        Me.pnlSQL_Local = New System.Windows.Forms.Panel()
        Me.chbUserInstance = New System.Windows.Forms.CheckBox()
        Me.lblSQL_DBLocation = New System.Windows.Forms.Label()
        Me.btnTestConnection = New System.Windows.Forms.Button()
        Me.rbSQL_Server = New System.Windows.Forms.RadioButton()
        Me.pnlSQL_Server = New System.Windows.Forms.Panel()
        Me.gbSecurity = New System.Windows.Forms.GroupBox()
        Me.rbNone = New System.Windows.Forms.RadioButton()
        Me.rbTrustedConnection = New System.Windows.Forms.RadioButton()
        Me.rbIntegratedSecurity = New System.Windows.Forms.RadioButton()
        Me.rbIntegratedSecuritySSPI = New System.Windows.Forms.RadioButton()
        Me.txtSQL_Password = New System.Windows.Forms.MaskedTextBox()
        Me.lblSQL_ConnectTimeoutSeconds = New System.Windows.Forms.Label()
        Me.txtSQL_ConnectTimeout = New System.Windows.Forms.TextBox()
        Me.lblSQL_ConnectTimeout = New System.Windows.Forms.Label()
        Me.txtSQL_User = New System.Windows.Forms.TextBox()
        Me.lblSQL_Password = New System.Windows.Forms.Label()
        Me.txtSQL_Port = New System.Windows.Forms.TextBox()
        Me.txtSQL_IPAddress = New System.Windows.Forms.TextBox()
        Me.lblSQL_User = New System.Windows.Forms.Label()
        Me.lblSQL_Port = New System.Windows.Forms.Label()
        Me.lblSQL_IPAddress = New System.Windows.Forms.Label()
        Me.rbSQL_Local = New System.Windows.Forms.RadioButton()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.gbDatabaseSetup = New System.Windows.Forms.GroupBox()
        Me.gbSoftwareSetup = New System.Windows.Forms.GroupBox()
        Me.rbPROSLite = New System.Windows.Forms.RadioButton()
        Me.rbPROS = New System.Windows.Forms.RadioButton()
        Me.gbServer = New System.Windows.Forms.GroupBox()
        Me.txtServerPortLD = New System.Windows.Forms.TextBox()
        Me.lblLargeDataPort = New System.Windows.Forms.Label()
        Me.txtServerPort = New System.Windows.Forms.TextBox()
        Me.lblEventsPort = New System.Windows.Forms.Label()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.lblRunningStopped = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.tmrService = New System.Windows.Forms.Timer(Me.components)
        Me.pnlSQL.SuspendLayout()
        Me.pnlSQL_Local.SuspendLayout()
        Me.pnlSQL_Server.SuspendLayout()
        Me.gbSecurity.SuspendLayout()
        Me.gbDatabaseSetup.SuspendLayout()
        Me.gbSoftwareSetup.SuspendLayout()
        Me.gbServer.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbAccessDB
        '
        Me.rbAccessDB.AutoSize = True
        Me.rbAccessDB.Location = New System.Drawing.Point(107, 34)
        Me.rbAccessDB.Name = "rbAccessDB"
        Me.rbAccessDB.Size = New System.Drawing.Size(79, 17)
        Me.rbAccessDB.TabIndex = 20
        Me.rbAccessDB.TabStop = True
        Me.rbAccessDB.Text = "MS Access"
        Me.rbAccessDB.UseVisualStyleBackColor = True
        '
        'rbSQLDB
        '
        Me.rbSQLDB.AutoSize = True
        Me.rbSQLDB.Location = New System.Drawing.Point(257, 34)
        Me.rbSQLDB.Name = "rbSQLDB"
        Me.rbSQLDB.Size = New System.Drawing.Size(46, 17)
        Me.rbSQLDB.TabIndex = 21
        Me.rbSQLDB.TabStop = True
        Me.rbSQLDB.Text = "SQL"
        Me.rbSQLDB.UseVisualStyleBackColor = True
        '
        'pnlSQL
        '
        Me.pnlSQL.Controls.Add(Me.pnlSQL_Local)
        Me.pnlSQL.Controls.Add(Me.lblSQL_DBLocation)
        Me.pnlSQL.Controls.Add(Me.btnTestConnection)
        Me.pnlSQL.Controls.Add(Me.rbSQL_Server)
        Me.pnlSQL.Controls.Add(Me.pnlSQL_Server)
        Me.pnlSQL.Controls.Add(Me.rbSQL_Local)
        Me.pnlSQL.Location = New System.Drawing.Point(6, 57)
        Me.pnlSQL.Name = "pnlSQL"
        Me.pnlSQL.Size = New System.Drawing.Size(505, 300)
        Me.pnlSQL.TabIndex = 3
        Me.pnlSQL.Visible = False
        '
        'pnlSQL_Local
        '
        Me.pnlSQL_Local.Controls.Add(Me.chbUserInstance)
        Me.pnlSQL_Local.Location = New System.Drawing.Point(6, 66)
        Me.pnlSQL_Local.Name = "pnlSQL_Local"
        Me.pnlSQL_Local.Size = New System.Drawing.Size(161, 43)
        Me.pnlSQL_Local.TabIndex = 24
        Me.pnlSQL_Local.Visible = False
        '
        'chbUserInstance
        '
        Me.chbUserInstance.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chbUserInstance.Location = New System.Drawing.Point(14, 12)
        Me.chbUserInstance.Name = "chbUserInstance"
        Me.chbUserInstance.Size = New System.Drawing.Size(103, 17)
        Me.chbUserInstance.TabIndex = 0
        Me.chbUserInstance.Text = "User Instance"
        Me.chbUserInstance.UseVisualStyleBackColor = True
        '
        'lblSQL_DBLocation
        '
        Me.lblSQL_DBLocation.AutoSize = True
        Me.lblSQL_DBLocation.Location = New System.Drawing.Point(3, 9)
        Me.lblSQL_DBLocation.Name = "lblSQL_DBLocation"
        Me.lblSQL_DBLocation.Size = New System.Drawing.Size(176, 13)
        Me.lblSQL_DBLocation.TabIndex = 2
        Me.lblSQL_DBLocation.Text = "SQL Database engine and location:"
        '
        'btnTestConnection
        '
        Me.btnTestConnection.Location = New System.Drawing.Point(314, 98)
        Me.btnTestConnection.Name = "btnTestConnection"
        Me.btnTestConnection.Size = New System.Drawing.Size(137, 48)
        Me.btnTestConnection.TabIndex = 5
        Me.btnTestConnection.Text = "Test Connection"
        Me.btnTestConnection.UseVisualStyleBackColor = True
        '
        'rbSQL_Server
        '
        Me.rbSQL_Server.AutoSize = True
        Me.rbSQL_Server.Location = New System.Drawing.Point(196, 30)
        Me.rbSQL_Server.Name = "rbSQL_Server"
        Me.rbSQL_Server.Size = New System.Drawing.Size(302, 17)
        Me.rbSQL_Server.TabIndex = 23
        Me.rbSQL_Server.TabStop = True
        Me.rbSQL_Server.Text = "SQL Server or SQL Express (not default database location)"
        Me.rbSQL_Server.UseVisualStyleBackColor = True
        '
        'pnlSQL_Server
        '
        Me.pnlSQL_Server.Controls.Add(Me.gbSecurity)
        Me.pnlSQL_Server.Controls.Add(Me.txtSQL_Password)
        Me.pnlSQL_Server.Controls.Add(Me.lblSQL_ConnectTimeoutSeconds)
        Me.pnlSQL_Server.Controls.Add(Me.txtSQL_ConnectTimeout)
        Me.pnlSQL_Server.Controls.Add(Me.lblSQL_ConnectTimeout)
        Me.pnlSQL_Server.Controls.Add(Me.txtSQL_User)
        Me.pnlSQL_Server.Controls.Add(Me.lblSQL_Password)
        Me.pnlSQL_Server.Controls.Add(Me.txtSQL_Port)
        Me.pnlSQL_Server.Controls.Add(Me.txtSQL_IPAddress)
        Me.pnlSQL_Server.Controls.Add(Me.lblSQL_User)
        Me.pnlSQL_Server.Controls.Add(Me.lblSQL_Port)
        Me.pnlSQL_Server.Controls.Add(Me.lblSQL_IPAddress)
        Me.pnlSQL_Server.Location = New System.Drawing.Point(10, 52)
        Me.pnlSQL_Server.Name = "pnlSQL_Server"
        Me.pnlSQL_Server.Size = New System.Drawing.Size(268, 245)
        Me.pnlSQL_Server.TabIndex = 3
        Me.pnlSQL_Server.Visible = False
        '
        'gbSecurity
        '
        Me.gbSecurity.Controls.Add(Me.rbNone)
        Me.gbSecurity.Controls.Add(Me.rbTrustedConnection)
        Me.gbSecurity.Controls.Add(Me.rbIntegratedSecurity)
        Me.gbSecurity.Controls.Add(Me.rbIntegratedSecuritySSPI)
        Me.gbSecurity.Location = New System.Drawing.Point(9, 124)
        Me.gbSecurity.Name = "gbSecurity"
        Me.gbSecurity.Size = New System.Drawing.Size(200, 114)
        Me.gbSecurity.TabIndex = 17
        Me.gbSecurity.TabStop = False
        Me.gbSecurity.Text = "Security"
        '
        'rbNone
        '
        Me.rbNone.AutoSize = True
        Me.rbNone.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rbNone.Checked = True
        Me.rbNone.Location = New System.Drawing.Point(104, 19)
        Me.rbNone.Name = "rbNone"
        Me.rbNone.Size = New System.Drawing.Size(60, 17)
        Me.rbNone.TabIndex = 13
        Me.rbNone.TabStop = True
        Me.rbNone.Text = "None : "
        Me.rbNone.UseVisualStyleBackColor = True
        '
        'rbTrustedConnection
        '
        Me.rbTrustedConnection.AutoSize = True
        Me.rbTrustedConnection.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rbTrustedConnection.Location = New System.Drawing.Point(37, 88)
        Me.rbTrustedConnection.Name = "rbTrustedConnection"
        Me.rbTrustedConnection.Size = New System.Drawing.Size(127, 17)
        Me.rbTrustedConnection.TabIndex = 16
        Me.rbTrustedConnection.Text = "Trusted Connection : "
        Me.rbTrustedConnection.UseVisualStyleBackColor = True
        '
        'rbIntegratedSecurity
        '
        Me.rbIntegratedSecurity.AutoSize = True
        Me.rbIntegratedSecurity.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rbIntegratedSecurity.Location = New System.Drawing.Point(41, 42)
        Me.rbIntegratedSecurity.Name = "rbIntegratedSecurity"
        Me.rbIntegratedSecurity.Size = New System.Drawing.Size(123, 17)
        Me.rbIntegratedSecurity.TabIndex = 14
        Me.rbIntegratedSecurity.Text = "Integrated Security : "
        Me.rbIntegratedSecurity.UseVisualStyleBackColor = True
        '
        'rbIntegratedSecuritySSPI
        '
        Me.rbIntegratedSecuritySSPI.AutoSize = True
        Me.rbIntegratedSecuritySSPI.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rbIntegratedSecuritySSPI.Location = New System.Drawing.Point(14, 65)
        Me.rbIntegratedSecuritySSPI.Name = "rbIntegratedSecuritySSPI"
        Me.rbIntegratedSecuritySSPI.Size = New System.Drawing.Size(150, 17)
        Me.rbIntegratedSecuritySSPI.TabIndex = 15
        Me.rbIntegratedSecuritySSPI.Text = "Integrated Security SSPI : "
        Me.rbIntegratedSecuritySSPI.UseVisualStyleBackColor = True
        '
        'txtSQL_Password
        '
        Me.txtSQL_Password.Location = New System.Drawing.Point(140, 73)
        Me.txtSQL_Password.Name = "txtSQL_Password"
        Me.txtSQL_Password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSQL_Password.Size = New System.Drawing.Size(100, 20)
        Me.txtSQL_Password.TabIndex = 3
        '
        'lblSQL_ConnectTimeoutSeconds
        '
        Me.lblSQL_ConnectTimeoutSeconds.AutoSize = True
        Me.lblSQL_ConnectTimeoutSeconds.Location = New System.Drawing.Point(168, 97)
        Me.lblSQL_ConnectTimeoutSeconds.Name = "lblSQL_ConnectTimeoutSeconds"
        Me.lblSQL_ConnectTimeoutSeconds.Size = New System.Drawing.Size(47, 13)
        Me.lblSQL_ConnectTimeoutSeconds.TabIndex = 12
        Me.lblSQL_ConnectTimeoutSeconds.Text = "seconds"
        '
        'txtSQL_ConnectTimeout
        '
        Me.txtSQL_ConnectTimeout.Location = New System.Drawing.Point(140, 94)
        Me.txtSQL_ConnectTimeout.Name = "txtSQL_ConnectTimeout"
        Me.txtSQL_ConnectTimeout.Size = New System.Drawing.Size(27, 20)
        Me.txtSQL_ConnectTimeout.TabIndex = 6
        Me.txtSQL_ConnectTimeout.Text = "30"
        '
        'lblSQL_ConnectTimeout
        '
        Me.lblSQL_ConnectTimeout.AutoSize = True
        Me.lblSQL_ConnectTimeout.Location = New System.Drawing.Point(40, 97)
        Me.lblSQL_ConnectTimeout.Name = "lblSQL_ConnectTimeout"
        Me.lblSQL_ConnectTimeout.Size = New System.Drawing.Size(94, 13)
        Me.lblSQL_ConnectTimeout.TabIndex = 11
        Me.lblSQL_ConnectTimeout.Text = "Connect Timeout :"
        '
        'txtSQL_User
        '
        Me.txtSQL_User.Location = New System.Drawing.Point(140, 53)
        Me.txtSQL_User.Name = "txtSQL_User"
        Me.txtSQL_User.Size = New System.Drawing.Size(100, 20)
        Me.txtSQL_User.TabIndex = 2
        '
        'lblSQL_Password
        '
        Me.lblSQL_Password.AutoSize = True
        Me.lblSQL_Password.Location = New System.Drawing.Point(50, 76)
        Me.lblSQL_Password.Name = "lblSQL_Password"
        Me.lblSQL_Password.Size = New System.Drawing.Size(84, 13)
        Me.lblSQL_Password.TabIndex = 10
        Me.lblSQL_Password.Text = "User Password :"
        '
        'txtSQL_Port
        '
        Me.txtSQL_Port.Location = New System.Drawing.Point(140, 32)
        Me.txtSQL_Port.Name = "txtSQL_Port"
        Me.txtSQL_Port.Size = New System.Drawing.Size(76, 20)
        Me.txtSQL_Port.TabIndex = 1
        Me.txtSQL_Port.Text = "1433"
        '
        'txtSQL_IPAddress
        '
        Me.txtSQL_IPAddress.Location = New System.Drawing.Point(140, 11)
        Me.txtSQL_IPAddress.Name = "txtSQL_IPAddress"
        Me.txtSQL_IPAddress.Size = New System.Drawing.Size(100, 20)
        Me.txtSQL_IPAddress.TabIndex = 0
        '
        'lblSQL_User
        '
        Me.lblSQL_User.AutoSize = True
        Me.lblSQL_User.Location = New System.Drawing.Point(85, 56)
        Me.lblSQL_User.Name = "lblSQL_User"
        Me.lblSQL_User.Size = New System.Drawing.Size(49, 13)
        Me.lblSQL_User.TabIndex = 9
        Me.lblSQL_User.Text = "User ID :"
        '
        'lblSQL_Port
        '
        Me.lblSQL_Port.AutoSize = True
        Me.lblSQL_Port.Location = New System.Drawing.Point(101, 34)
        Me.lblSQL_Port.Name = "lblSQL_Port"
        Me.lblSQL_Port.Size = New System.Drawing.Size(32, 13)
        Me.lblSQL_Port.TabIndex = 8
        Me.lblSQL_Port.Text = "Port :"
        '
        'lblSQL_IPAddress
        '
        Me.lblSQL_IPAddress.AutoSize = True
        Me.lblSQL_IPAddress.Location = New System.Drawing.Point(6, 14)
        Me.lblSQL_IPAddress.Name = "lblSQL_IPAddress"
        Me.lblSQL_IPAddress.Size = New System.Drawing.Size(128, 13)
        Me.lblSQL_IPAddress.TabIndex = 7
        Me.lblSQL_IPAddress.Text = "SQL Server's IP address :"
        '
        'rbSQL_Local
        '
        Me.rbSQL_Local.AutoSize = True
        Me.rbSQL_Local.Location = New System.Drawing.Point(196, 7)
        Me.rbSQL_Local.Name = "rbSQL_Local"
        Me.rbSQL_Local.Size = New System.Drawing.Size(216, 17)
        Me.rbSQL_Local.TabIndex = 22
        Me.rbSQL_Local.TabStop = True
        Me.rbSQL_Local.Text = "SQL Express (Default database location)"
        Me.rbSQL_Local.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(200, 527)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(137, 48)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = "Apply"
        Me.btnSave.UseVisualStyleBackColor = True
        Me.btnSave.Visible = False
        '
        'gbDatabaseSetup
        '
        Me.gbDatabaseSetup.Controls.Add(Me.rbAccessDB)
        Me.gbDatabaseSetup.Controls.Add(Me.pnlSQL)
        Me.gbDatabaseSetup.Controls.Add(Me.rbSQLDB)
        Me.gbDatabaseSetup.Location = New System.Drawing.Point(13, 152)
        Me.gbDatabaseSetup.Name = "gbDatabaseSetup"
        Me.gbDatabaseSetup.Size = New System.Drawing.Size(517, 363)
        Me.gbDatabaseSetup.TabIndex = 24
        Me.gbDatabaseSetup.TabStop = False
        Me.gbDatabaseSetup.Text = "Select the Database type you want to use :"
        Me.gbDatabaseSetup.Visible = False
        '
        'gbSoftwareSetup
        '
        Me.gbSoftwareSetup.Controls.Add(Me.rbPROSLite)
        Me.gbSoftwareSetup.Controls.Add(Me.rbPROS)
        Me.gbSoftwareSetup.Location = New System.Drawing.Point(467, 514)
        Me.gbSoftwareSetup.Name = "gbSoftwareSetup"
        Me.gbSoftwareSetup.Size = New System.Drawing.Size(517, 61)
        Me.gbSoftwareSetup.TabIndex = 23
        Me.gbSoftwareSetup.TabStop = False
        Me.gbSoftwareSetup.Text = "Select the version of the software you would use :"
        Me.gbSoftwareSetup.Visible = False
        '
        'rbPROSLite
        '
        Me.rbPROSLite.AutoSize = True
        Me.rbPROSLite.Location = New System.Drawing.Point(256, 31)
        Me.rbPROSLite.Name = "rbPROSLite"
        Me.rbPROSLite.Size = New System.Drawing.Size(42, 17)
        Me.rbPROSLite.TabIndex = 27
        Me.rbPROSLite.TabStop = True
        Me.rbPROSLite.Text = "Lite"
        Me.rbPROSLite.UseVisualStyleBackColor = True
        '
        'rbPROS
        '
        Me.rbPROS.AutoSize = True
        Me.rbPROS.Location = New System.Drawing.Point(106, 31)
        Me.rbPROS.Name = "rbPROS"
        Me.rbPROS.Size = New System.Drawing.Size(82, 17)
        Me.rbPROS.TabIndex = 26
        Me.rbPROS.TabStop = True
        Me.rbPROS.Text = "Professional"
        Me.rbPROS.UseVisualStyleBackColor = True
        '
        'gbServer
        '
        Me.gbServer.Controls.Add(Me.txtServerPortLD)
        Me.gbServer.Controls.Add(Me.lblLargeDataPort)
        Me.gbServer.Controls.Add(Me.txtServerPort)
        Me.gbServer.Controls.Add(Me.lblEventsPort)
        Me.gbServer.Controls.Add(Me.btnRemove)
        Me.gbServer.Controls.Add(Me.btnStop)
        Me.gbServer.Controls.Add(Me.btnStart)
        Me.gbServer.Location = New System.Drawing.Point(12, 28)
        Me.gbServer.Name = "gbServer"
        Me.gbServer.Size = New System.Drawing.Size(518, 118)
        Me.gbServer.TabIndex = 25
        Me.gbServer.TabStop = False
        Me.gbServer.Text = "Server"
        '
        'txtServerPortLD
        '
        Me.txtServerPortLD.Location = New System.Drawing.Point(6, 81)
        Me.txtServerPortLD.Name = "txtServerPortLD"
        Me.txtServerPortLD.Size = New System.Drawing.Size(100, 20)
        Me.txtServerPortLD.TabIndex = 8
        '
        'lblLargeDataPort
        '
        Me.lblLargeDataPort.AutoSize = True
        Me.lblLargeDataPort.Location = New System.Drawing.Point(9, 65)
        Me.lblLargeDataPort.Name = "lblLargeDataPort"
        Me.lblLargeDataPort.Size = New System.Drawing.Size(82, 13)
        Me.lblLargeDataPort.TabIndex = 7
        Me.lblLargeDataPort.Text = "Large Data Port"
        '
        'txtServerPort
        '
        Me.txtServerPort.Location = New System.Drawing.Point(6, 35)
        Me.txtServerPort.Name = "txtServerPort"
        Me.txtServerPort.Size = New System.Drawing.Size(100, 20)
        Me.txtServerPort.TabIndex = 6
        '
        'lblEventsPort
        '
        Me.lblEventsPort.AutoSize = True
        Me.lblEventsPort.Location = New System.Drawing.Point(9, 19)
        Me.lblEventsPort.Name = "lblEventsPort"
        Me.lblEventsPort.Size = New System.Drawing.Size(62, 13)
        Me.lblEventsPort.TabIndex = 5
        Me.lblEventsPort.Text = "Events Port"
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(427, 44)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(85, 50)
        Me.btnRemove.TabIndex = 2
        Me.btnRemove.Text = "Remove"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'btnStop
        '
        Me.btnStop.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStop.Location = New System.Drawing.Point(265, 35)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(103, 66)
        Me.btnStop.TabIndex = 1
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnStart
        '
        Me.btnStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStart.Location = New System.Drawing.Point(156, 35)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(103, 66)
        Me.btnStart.TabIndex = 0
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'lblRunningStopped
        '
        Me.lblRunningStopped.AutoSize = True
        Me.lblRunningStopped.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblRunningStopped.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRunningStopped.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRunningStopped.Location = New System.Drawing.Point(265, 7)
        Me.lblRunningStopped.Name = "lblRunningStopped"
        Me.lblRunningStopped.Size = New System.Drawing.Size(69, 18)
        Me.lblRunningStopped.TabIndex = 4
        Me.lblRunningStopped.Text = "Stopped"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(209, 9)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(50, 13)
        Me.lblStatus.TabIndex = 3
        Me.lblStatus.Text = "STATUS"
        '
        'tmrService
        '
        Me.tmrService.Interval = 10000
        '
        'frmServerSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(542, 154)
        Me.Controls.Add(Me.gbServer)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.gbSoftwareSetup)
        Me.Controls.Add(Me.gbDatabaseSetup)
        Me.Controls.Add(Me.lblRunningStopped)
        Me.Controls.Add(Me.lblStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmServerSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Server Setup"
        Me.TopMost = True
        Me.pnlSQL.ResumeLayout(False)
        Me.pnlSQL.PerformLayout()
        Me.pnlSQL_Local.ResumeLayout(False)
        Me.pnlSQL_Server.ResumeLayout(False)
        Me.pnlSQL_Server.PerformLayout()
        Me.gbSecurity.ResumeLayout(False)
        Me.gbSecurity.PerformLayout()
        Me.gbDatabaseSetup.ResumeLayout(False)
        Me.gbDatabaseSetup.PerformLayout()
        Me.gbSoftwareSetup.ResumeLayout(False)
        Me.gbSoftwareSetup.PerformLayout()
        Me.gbServer.ResumeLayout(False)
        Me.gbServer.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbAccessDB As System.Windows.Forms.RadioButton
    Friend WithEvents rbSQLDB As System.Windows.Forms.RadioButton
    Friend WithEvents pnlSQL As System.Windows.Forms.Panel
    Friend WithEvents rbSQL_Server As System.Windows.Forms.RadioButton
    Friend WithEvents rbSQL_Local As System.Windows.Forms.RadioButton
    Friend WithEvents pnlSQL_Server As System.Windows.Forms.Panel
    Friend WithEvents lblSQL_DBLocation As System.Windows.Forms.Label
    Friend WithEvents lblSQL_User As System.Windows.Forms.Label
    Friend WithEvents lblSQL_Port As System.Windows.Forms.Label
    Friend WithEvents lblSQL_IPAddress As System.Windows.Forms.Label
    Friend WithEvents txtSQL_Port As System.Windows.Forms.TextBox
    Friend WithEvents txtSQL_IPAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtSQL_User As System.Windows.Forms.TextBox
    Friend WithEvents lblSQL_Password As System.Windows.Forms.Label
    Friend WithEvents lblSQL_ConnectTimeout As System.Windows.Forms.Label
    Friend WithEvents lblSQL_ConnectTimeoutSeconds As System.Windows.Forms.Label
    Friend WithEvents txtSQL_ConnectTimeout As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnTestConnection As System.Windows.Forms.Button
    Friend WithEvents txtSQL_Password As System.Windows.Forms.MaskedTextBox
    Friend WithEvents gbDatabaseSetup As System.Windows.Forms.GroupBox
    Friend WithEvents gbSoftwareSetup As System.Windows.Forms.GroupBox
    Friend WithEvents rbPROS As System.Windows.Forms.RadioButton
    Friend WithEvents rbPROSLite As System.Windows.Forms.RadioButton
    Friend WithEvents rbTrustedConnection As System.Windows.Forms.RadioButton
    Friend WithEvents rbIntegratedSecuritySSPI As System.Windows.Forms.RadioButton
    Friend WithEvents rbIntegratedSecurity As System.Windows.Forms.RadioButton
    Friend WithEvents rbNone As System.Windows.Forms.RadioButton
    Friend WithEvents gbSecurity As System.Windows.Forms.GroupBox
    Friend WithEvents pnlSQL_Local As System.Windows.Forms.Panel
    Friend WithEvents chbUserInstance As System.Windows.Forms.CheckBox
    Friend WithEvents gbServer As System.Windows.Forms.GroupBox
    Friend WithEvents lblRunningStopped As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents tmrService As System.Windows.Forms.Timer
    Friend WithEvents txtServerPortLD As System.Windows.Forms.TextBox
    Friend WithEvents lblLargeDataPort As System.Windows.Forms.Label
    Friend WithEvents txtServerPort As System.Windows.Forms.TextBox
    Friend WithEvents lblEventsPort As System.Windows.Forms.Label
End Class
