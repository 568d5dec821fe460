<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetupPortalOnline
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
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtIP = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtMask = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtGateway = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.nudPort = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.nudSetupPort = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.btnChange = New System.Windows.Forms.Button()
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSetupPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "IP address"
        '
        'txtIP
        '
        Me.txtIP.Location = New System.Drawing.Point(180, 15)
        Me.txtIP.MaxLength = 15
        Me.txtIP.Name = "txtIP"
        Me.txtIP.Size = New System.Drawing.Size(150, 22)
        Me.txtIP.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Subnet mask"
        '
        'txtMask
        '
        Me.txtMask.Location = New System.Drawing.Point(180, 45)
        Me.txtMask.MaxLength = 15
        Me.txtMask.Name = "txtMask"
        Me.txtMask.Size = New System.Drawing.Size(150, 22)
        Me.txtMask.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 78)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Gateway"
        '
        'txtGateway
        '
        Me.txtGateway.Location = New System.Drawing.Point(180, 75)
        Me.txtGateway.MaxLength = 15
        Me.txtGateway.Name = "txtGateway"
        Me.txtGateway.Size = New System.Drawing.Size(150, 22)
        Me.txtGateway.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 108)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "TCP port"
        '
        'nudPort
        '
        Me.nudPort.Location = New System.Drawing.Point(180, 105)
        Me.nudPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nudPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPort.Name = "nudPort"
        Me.nudPort.Size = New System.Drawing.Size(100, 22)
        Me.nudPort.TabIndex = 3
        Me.nudPort.Value = New Decimal(New Integer() {4001, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 138)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Setup port"
        '
        'nudSetupPort
        '
        Me.nudSetupPort.Location = New System.Drawing.Point(180, 135)
        Me.nudSetupPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nudSetupPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudSetupPort.Name = "nudSetupPort"
        Me.nudSetupPort.Size = New System.Drawing.Size(100, 22)
        Me.nudSetupPort.TabIndex = 4
        Me.nudSetupPort.Value = New Decimal(New Integer() {8000, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 168)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Password"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(180, 165)
        Me.txtPassword.MaxLength = 8
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(100, 22)
        Me.txtPassword.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(13, 198)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Device name"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(180, 195)
        Me.txtName.MaxLength = 19
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(150, 22)
        Me.txtName.TabIndex = 6
        '
        'btnChange
        '
        Me.btnChange.Location = New System.Drawing.Point(216, 235)
        Me.btnChange.Name = "btnChange"
        Me.btnChange.Size = New System.Drawing.Size(114, 45)
        Me.btnChange.TabIndex = 7
        Me.btnChange.Text = "Save && Exit"
        Me.btnChange.UseVisualStyleBackColor = True
        '
        'frmSetupPortalOnline
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(348, 295)
        Me.Controls.Add(Me.btnChange)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.nudSetupPort)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.nudPort)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtGateway)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtMask)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtIP)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetupPortalOnline"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Portal setup"
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudSetupPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMask As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtGateway As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents nudPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents nudSetupPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents btnChange As System.Windows.Forms.Button
End Class
