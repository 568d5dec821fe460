<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCardDetailsUSB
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
        Me.lblUser = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.lblCardID = New System.Windows.Forms.Label()
        Me.txtID = New System.Windows.Forms.TextBox()
        Me.gbCardID = New System.Windows.Forms.GroupBox()
        Me.txtUserCode = New System.Windows.Forms.TextBox()
        Me.lblUserCode = New System.Windows.Forms.Label()
        Me.txtSiteCode = New System.Windows.Forms.TextBox()
        Me.lblSiteCode = New System.Windows.Forms.Label()
        Me.gbCardID_Wiegand26 = New System.Windows.Forms.GroupBox()
        Me.txtUserCode_Wiegand26 = New System.Windows.Forms.TextBox()
        Me.lblUserCodeWiegand26 = New System.Windows.Forms.Label()
        Me.txtSiteCode_Wiegand26 = New System.Windows.Forms.TextBox()
        Me.lblSiteCodeWiegand26 = New System.Windows.Forms.Label()
        Me.lblCardIDWiegand26 = New System.Windows.Forms.Label()
        Me.txtID_Wiegand26 = New System.Windows.Forms.TextBox()
        Me.lblCardType = New System.Windows.Forms.Label()
        Me.txtCardType = New System.Windows.Forms.TextBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnGoToUser = New System.Windows.Forms.Button()
        Me.chbFinger1 = New System.Windows.Forms.CheckBox()
        Me.chbFinger2 = New System.Windows.Forms.CheckBox()
        Me.gbFingers = New System.Windows.Forms.GroupBox()
        Me.btnFormat = New System.Windows.Forms.Button()
        Me.btnReadCard = New System.Windows.Forms.Button()
        Me.gbCardID.SuspendLayout()
        Me.gbCardID_Wiegand26.SuspendLayout()
        Me.gbFingers.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblUser
        '
        Me.lblUser.AutoSize = True
        Me.lblUser.Location = New System.Drawing.Point(13, 13)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(29, 13)
        Me.lblUser.TabIndex = 0
        Me.lblUser.Text = "User"
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(110, 10)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.ReadOnly = True
        Me.txtUserName.Size = New System.Drawing.Size(302, 20)
        Me.txtUserName.TabIndex = 1
        '
        'lblCardID
        '
        Me.lblCardID.AutoSize = True
        Me.lblCardID.Location = New System.Drawing.Point(6, 27)
        Me.lblCardID.Name = "lblCardID"
        Me.lblCardID.Size = New System.Drawing.Size(43, 13)
        Me.lblCardID.TabIndex = 2
        Me.lblCardID.Text = "Card ID"
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(98, 24)
        Me.txtID.Name = "txtID"
        Me.txtID.ReadOnly = True
        Me.txtID.Size = New System.Drawing.Size(130, 20)
        Me.txtID.TabIndex = 3
        '
        'gbCardID
        '
        Me.gbCardID.Controls.Add(Me.txtUserCode)
        Me.gbCardID.Controls.Add(Me.lblUserCode)
        Me.gbCardID.Controls.Add(Me.txtSiteCode)
        Me.gbCardID.Controls.Add(Me.lblSiteCode)
        Me.gbCardID.Controls.Add(Me.lblCardID)
        Me.gbCardID.Controls.Add(Me.txtID)
        Me.gbCardID.Location = New System.Drawing.Point(12, 32)
        Me.gbCardID.Name = "gbCardID"
        Me.gbCardID.Size = New System.Drawing.Size(400, 85)
        Me.gbCardID.TabIndex = 4
        Me.gbCardID.TabStop = False
        Me.gbCardID.Text = "Wiegand34"
        '
        'txtUserCode
        '
        Me.txtUserCode.Location = New System.Drawing.Point(295, 55)
        Me.txtUserCode.Name = "txtUserCode"
        Me.txtUserCode.ReadOnly = True
        Me.txtUserCode.Size = New System.Drawing.Size(51, 20)
        Me.txtUserCode.TabIndex = 7
        '
        'lblUserCode
        '
        Me.lblUserCode.AutoSize = True
        Me.lblUserCode.Location = New System.Drawing.Point(197, 58)
        Me.lblUserCode.Name = "lblUserCode"
        Me.lblUserCode.Size = New System.Drawing.Size(57, 13)
        Me.lblUserCode.TabIndex = 6
        Me.lblUserCode.Text = "User Code"
        '
        'txtSiteCode
        '
        Me.txtSiteCode.Location = New System.Drawing.Point(98, 55)
        Me.txtSiteCode.Name = "txtSiteCode"
        Me.txtSiteCode.ReadOnly = True
        Me.txtSiteCode.Size = New System.Drawing.Size(51, 20)
        Me.txtSiteCode.TabIndex = 5
        '
        'lblSiteCode
        '
        Me.lblSiteCode.AutoSize = True
        Me.lblSiteCode.Location = New System.Drawing.Point(6, 58)
        Me.lblSiteCode.Name = "lblSiteCode"
        Me.lblSiteCode.Size = New System.Drawing.Size(53, 13)
        Me.lblSiteCode.TabIndex = 4
        Me.lblSiteCode.Text = "Site Code"
        '
        'gbCardID_Wiegand26
        '
        Me.gbCardID_Wiegand26.Controls.Add(Me.txtUserCode_Wiegand26)
        Me.gbCardID_Wiegand26.Controls.Add(Me.lblUserCodeWiegand26)
        Me.gbCardID_Wiegand26.Controls.Add(Me.txtSiteCode_Wiegand26)
        Me.gbCardID_Wiegand26.Controls.Add(Me.lblSiteCodeWiegand26)
        Me.gbCardID_Wiegand26.Controls.Add(Me.lblCardIDWiegand26)
        Me.gbCardID_Wiegand26.Controls.Add(Me.txtID_Wiegand26)
        Me.gbCardID_Wiegand26.Location = New System.Drawing.Point(12, 123)
        Me.gbCardID_Wiegand26.Name = "gbCardID_Wiegand26"
        Me.gbCardID_Wiegand26.Size = New System.Drawing.Size(400, 87)
        Me.gbCardID_Wiegand26.TabIndex = 5
        Me.gbCardID_Wiegand26.TabStop = False
        Me.gbCardID_Wiegand26.Text = "Wiegand 26"
        '
        'txtUserCode_Wiegand26
        '
        Me.txtUserCode_Wiegand26.Location = New System.Drawing.Point(295, 56)
        Me.txtUserCode_Wiegand26.Name = "txtUserCode_Wiegand26"
        Me.txtUserCode_Wiegand26.ReadOnly = True
        Me.txtUserCode_Wiegand26.Size = New System.Drawing.Size(51, 20)
        Me.txtUserCode_Wiegand26.TabIndex = 13
        '
        'lblUserCodeWiegand26
        '
        Me.lblUserCodeWiegand26.AutoSize = True
        Me.lblUserCodeWiegand26.Location = New System.Drawing.Point(197, 59)
        Me.lblUserCodeWiegand26.Name = "lblUserCodeWiegand26"
        Me.lblUserCodeWiegand26.Size = New System.Drawing.Size(57, 13)
        Me.lblUserCodeWiegand26.TabIndex = 12
        Me.lblUserCodeWiegand26.Text = "User Code"
        '
        'txtSiteCode_Wiegand26
        '
        Me.txtSiteCode_Wiegand26.Location = New System.Drawing.Point(98, 56)
        Me.txtSiteCode_Wiegand26.Name = "txtSiteCode_Wiegand26"
        Me.txtSiteCode_Wiegand26.ReadOnly = True
        Me.txtSiteCode_Wiegand26.Size = New System.Drawing.Size(51, 20)
        Me.txtSiteCode_Wiegand26.TabIndex = 11
        '
        'lblSiteCodeWiegand26
        '
        Me.lblSiteCodeWiegand26.AutoSize = True
        Me.lblSiteCodeWiegand26.Location = New System.Drawing.Point(6, 59)
        Me.lblSiteCodeWiegand26.Name = "lblSiteCodeWiegand26"
        Me.lblSiteCodeWiegand26.Size = New System.Drawing.Size(53, 13)
        Me.lblSiteCodeWiegand26.TabIndex = 10
        Me.lblSiteCodeWiegand26.Text = "Site Code"
        '
        'lblCardIDWiegand26
        '
        Me.lblCardIDWiegand26.AutoSize = True
        Me.lblCardIDWiegand26.Location = New System.Drawing.Point(6, 28)
        Me.lblCardIDWiegand26.Name = "lblCardIDWiegand26"
        Me.lblCardIDWiegand26.Size = New System.Drawing.Size(43, 13)
        Me.lblCardIDWiegand26.TabIndex = 8
        Me.lblCardIDWiegand26.Text = "Card ID"
        '
        'txtID_Wiegand26
        '
        Me.txtID_Wiegand26.Location = New System.Drawing.Point(98, 25)
        Me.txtID_Wiegand26.Name = "txtID_Wiegand26"
        Me.txtID_Wiegand26.ReadOnly = True
        Me.txtID_Wiegand26.Size = New System.Drawing.Size(130, 20)
        Me.txtID_Wiegand26.TabIndex = 9
        '
        'lblCardType
        '
        Me.lblCardType.AutoSize = True
        Me.lblCardType.Location = New System.Drawing.Point(13, 226)
        Me.lblCardType.Name = "lblCardType"
        Me.lblCardType.Size = New System.Drawing.Size(56, 13)
        Me.lblCardType.TabIndex = 6
        Me.lblCardType.Text = "Card Type"
        '
        'txtCardType
        '
        Me.txtCardType.Location = New System.Drawing.Point(110, 223)
        Me.txtCardType.Name = "txtCardType"
        Me.txtCardType.ReadOnly = True
        Me.txtCardType.Size = New System.Drawing.Size(130, 20)
        Me.txtCardType.TabIndex = 7
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(153, 371)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(114, 42)
        Me.btnClose.TabIndex = 8
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnGoToUser
        '
        Me.btnGoToUser.Location = New System.Drawing.Point(16, 316)
        Me.btnGoToUser.Name = "btnGoToUser"
        Me.btnGoToUser.Size = New System.Drawing.Size(114, 44)
        Me.btnGoToUser.TabIndex = 9
        Me.btnGoToUser.Text = "Go to user"
        Me.btnGoToUser.UseVisualStyleBackColor = True
        '
        'chbFinger1
        '
        Me.chbFinger1.AutoCheck = False
        Me.chbFinger1.AutoSize = True
        Me.chbFinger1.Location = New System.Drawing.Point(9, 19)
        Me.chbFinger1.Name = "chbFinger1"
        Me.chbFinger1.Size = New System.Drawing.Size(64, 17)
        Me.chbFinger1.TabIndex = 12
        Me.chbFinger1.Text = "Finger 1"
        Me.chbFinger1.UseVisualStyleBackColor = True
        '
        'chbFinger2
        '
        Me.chbFinger2.AutoCheck = False
        Me.chbFinger2.AutoSize = True
        Me.chbFinger2.Location = New System.Drawing.Point(134, 19)
        Me.chbFinger2.Name = "chbFinger2"
        Me.chbFinger2.Size = New System.Drawing.Size(64, 17)
        Me.chbFinger2.TabIndex = 13
        Me.chbFinger2.Text = "Finger 2"
        Me.chbFinger2.UseVisualStyleBackColor = True
        '
        'gbFingers
        '
        Me.gbFingers.Controls.Add(Me.chbFinger1)
        Me.gbFingers.Controls.Add(Me.chbFinger2)
        Me.gbFingers.Location = New System.Drawing.Point(12, 256)
        Me.gbFingers.Name = "gbFingers"
        Me.gbFingers.Size = New System.Drawing.Size(400, 46)
        Me.gbFingers.TabIndex = 14
        Me.gbFingers.TabStop = False
        Me.gbFingers.Text = "Fingers saved on card"
        '
        'btnFormat
        '
        Me.btnFormat.Location = New System.Drawing.Point(290, 316)
        Me.btnFormat.Name = "btnFormat"
        Me.btnFormat.Size = New System.Drawing.Size(114, 44)
        Me.btnFormat.TabIndex = 15
        Me.btnFormat.Text = "Format Card"
        Me.btnFormat.UseVisualStyleBackColor = True
        Me.btnFormat.Visible = False
        '
        'btnReadCard
        '
        Me.btnReadCard.Location = New System.Drawing.Point(153, 316)
        Me.btnReadCard.Name = "btnReadCard"
        Me.btnReadCard.Size = New System.Drawing.Size(114, 42)
        Me.btnReadCard.TabIndex = 16
        Me.btnReadCard.Text = "Read Card" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Again"
        Me.btnReadCard.UseVisualStyleBackColor = True
        '
        'frmCardDetailsUSB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(426, 423)
        Me.Controls.Add(Me.btnReadCard)
        Me.Controls.Add(Me.btnFormat)
        Me.Controls.Add(Me.gbFingers)
        Me.Controls.Add(Me.btnGoToUser)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.txtCardType)
        Me.Controls.Add(Me.lblCardType)
        Me.Controls.Add(Me.gbCardID_Wiegand26)
        Me.Controls.Add(Me.gbCardID)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.lblUser)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(434, 460)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(434, 460)
        Me.Name = "frmCardDetailsUSB"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.gbCardID.ResumeLayout(False)
        Me.gbCardID.PerformLayout()
        Me.gbCardID_Wiegand26.ResumeLayout(False)
        Me.gbCardID_Wiegand26.PerformLayout()
        Me.gbFingers.ResumeLayout(False)
        Me.gbFingers.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblCardID As System.Windows.Forms.Label
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents gbCardID As System.Windows.Forms.GroupBox
    Friend WithEvents txtSiteCode As System.Windows.Forms.TextBox
    Friend WithEvents lblSiteCode As System.Windows.Forms.Label
    Friend WithEvents txtUserCode As System.Windows.Forms.TextBox
    Friend WithEvents lblUserCode As System.Windows.Forms.Label
    Friend WithEvents gbCardID_Wiegand26 As System.Windows.Forms.GroupBox
    Friend WithEvents txtUserCode_Wiegand26 As System.Windows.Forms.TextBox
    Friend WithEvents lblUserCodeWiegand26 As System.Windows.Forms.Label
    Friend WithEvents txtSiteCode_Wiegand26 As System.Windows.Forms.TextBox
    Friend WithEvents lblSiteCodeWiegand26 As System.Windows.Forms.Label
    Friend WithEvents lblCardIDWiegand26 As System.Windows.Forms.Label
    Friend WithEvents txtID_Wiegand26 As System.Windows.Forms.TextBox
    Friend WithEvents lblCardType As System.Windows.Forms.Label
    Friend WithEvents txtCardType As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnGoToUser As System.Windows.Forms.Button
    Friend WithEvents chbFinger1 As System.Windows.Forms.CheckBox
    Friend WithEvents chbFinger2 As System.Windows.Forms.CheckBox
    Friend WithEvents gbFingers As System.Windows.Forms.GroupBox
    Friend WithEvents btnFormat As System.Windows.Forms.Button
    Friend WithEvents btnReadCard As System.Windows.Forms.Button
End Class
