<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReader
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReader))
        Me.btnChange = New System.Windows.Forms.Button
        Me.txtName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.cbWiegand = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.cbType = New System.Windows.Forms.ComboBox
        Me.txtInfo = New System.Windows.Forms.RichTextBox
        Me.picReader = New System.Windows.Forms.PictureBox
        Me.lblWebLink = New System.Windows.Forms.LinkLabel
        Me.cbBacklight = New System.Windows.Forms.CheckBox
        Me.cbBuzzer = New System.Windows.Forms.CheckBox
        Me.cboxSensitivity = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cboxSecurity = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtSerial = New System.Windows.Forms.MaskedTextBox
        Me.txtWrong_Finger = New System.Windows.Forms.TextBox
        Me.chkSend_Wrong_Finger = New System.Windows.Forms.CheckBox
        Me.gbKeypadBio = New System.Windows.Forms.GroupBox
        Me.txtB = New System.Windows.Forms.TextBox
        Me.cboxEntryModeBio = New System.Windows.Forms.ComboBox
        Me.txtA = New System.Windows.Forms.TextBox
        Me.lblEntryMode = New System.Windows.Forms.Label
        Me.chkSendB = New System.Windows.Forms.CheckBox
        Me.chkSend_A = New System.Windows.Forms.CheckBox
        Me.txtWrong_Code = New System.Windows.Forms.TextBox
        Me.chkSend_Wrong_Code = New System.Windows.Forms.CheckBox
        Me.cbWiegandOutput = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cbBacklightKeypad = New System.Windows.Forms.CheckBox
        CType(Me.picReader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbKeypadBio.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnChange
        '
        Me.btnChange.BackColor = System.Drawing.SystemColors.Control
        Me.btnChange.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnChange.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.btnChange.FlatAppearance.BorderSize = 3
        Me.btnChange.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnChange.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnChange.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnChange.Location = New System.Drawing.Point(331, 429)
        Me.btnChange.Name = "btnChange"
        Me.btnChange.Size = New System.Drawing.Size(109, 67)
        Me.btnChange.TabIndex = 1
        Me.btnChange.Text = "Save && Exit"
        Me.btnChange.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnChange.UseVisualStyleBackColor = True
        '
        'txtName
        '
        Me.txtName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.txtName.Location = New System.Drawing.Point(196, 3)
        Me.txtName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtName.MaxLength = 30
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(301, 22)
        Me.txtName.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(18, 9)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 16)
        Me.Label1.TabIndex = 39
        Me.Label1.Text = "Name"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(18, 69)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(92, 16)
        Me.Label8.TabIndex = 63
        Me.Label8.Text = "Wiegand type"
        '
        'cbWiegand
        '
        Me.cbWiegand.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWiegand.FormattingEnabled = True
        Me.cbWiegand.Location = New System.Drawing.Point(196, 61)
        Me.cbWiegand.Name = "cbWiegand"
        Me.cbWiegand.Size = New System.Drawing.Size(301, 24)
        Me.cbWiegand.TabIndex = 5
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.SystemColors.Control
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(18, 39)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(40, 16)
        Me.Label9.TabIndex = 65
        Me.Label9.Text = "Type"
        '
        'cbType
        '
        Me.cbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbType.FormattingEnabled = True
        Me.cbType.IntegralHeight = False
        Me.cbType.Location = New System.Drawing.Point(196, 31)
        Me.cbType.MaxDropDownItems = 16
        Me.cbType.MaxLength = 20
        Me.cbType.Name = "cbType"
        Me.cbType.Size = New System.Drawing.Size(301, 24)
        Me.cbType.TabIndex = 1
        '
        'txtInfo
        '
        Me.txtInfo.BackColor = System.Drawing.SystemColors.Info
        Me.txtInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.txtInfo.ForeColor = System.Drawing.Color.Gray
        Me.txtInfo.Location = New System.Drawing.Point(515, 135)
        Me.txtInfo.Name = "txtInfo"
        Me.txtInfo.ReadOnly = True
        Me.txtInfo.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtInfo.Size = New System.Drawing.Size(274, 243)
        Me.txtInfo.TabIndex = 98
        Me.txtInfo.Text = ""
        '
        'picReader
        '
        Me.picReader.ImageLocation = ""
        Me.picReader.Location = New System.Drawing.Point(515, 11)
        Me.picReader.Name = "picReader"
        Me.picReader.Size = New System.Drawing.Size(274, 120)
        Me.picReader.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picReader.TabIndex = 92
        Me.picReader.TabStop = False
        '
        'lblWebLink
        '
        Me.lblWebLink.AutoSize = True
        Me.lblWebLink.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.lblWebLink.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWebLink.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblWebLink.LinkColor = System.Drawing.SystemColors.Highlight
        Me.lblWebLink.Location = New System.Drawing.Point(519, 393)
        Me.lblWebLink.Name = "lblWebLink"
        Me.lblWebLink.Size = New System.Drawing.Size(138, 16)
        Me.lblWebLink.TabIndex = 99
        Me.lblWebLink.TabStop = True
        Me.lblWebLink.Text = "Product Web Page"
        Me.lblWebLink.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbBacklight
        '
        Me.cbBacklight.AutoSize = True
        Me.cbBacklight.Location = New System.Drawing.Point(18, 249)
        Me.cbBacklight.Name = "cbBacklight"
        Me.cbBacklight.Size = New System.Drawing.Size(82, 20)
        Me.cbBacklight.TabIndex = 94
        Me.cbBacklight.Text = "Backlight"
        Me.cbBacklight.UseVisualStyleBackColor = True
        '
        'cbBuzzer
        '
        Me.cbBuzzer.AutoSize = True
        Me.cbBuzzer.Location = New System.Drawing.Point(18, 143)
        Me.cbBuzzer.Name = "cbBuzzer"
        Me.cbBuzzer.Size = New System.Drawing.Size(67, 20)
        Me.cbBuzzer.TabIndex = 93
        Me.cbBuzzer.Text = "Buzzer"
        Me.cbBuzzer.UseVisualStyleBackColor = True
        '
        'cboxSensitivity
        '
        Me.cboxSensitivity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxSensitivity.FormattingEnabled = True
        Me.cboxSensitivity.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cboxSensitivity.Location = New System.Drawing.Point(394, 187)
        Me.cboxSensitivity.Name = "cboxSensitivity"
        Me.cboxSensitivity.Size = New System.Drawing.Size(103, 24)
        Me.cboxSensitivity.TabIndex = 89
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(18, 195)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(137, 16)
        Me.Label4.TabIndex = 90
        Me.Label4.Text = "Sensitivity (0 = lowest)"
        '
        'cboxSecurity
        '
        Me.cboxSecurity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxSecurity.FormattingEnabled = True
        Me.cboxSecurity.Location = New System.Drawing.Point(295, 156)
        Me.cboxSecurity.Name = "cboxSecurity"
        Me.cboxSecurity.Size = New System.Drawing.Size(202, 24)
        Me.cboxSecurity.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.Label5.Location = New System.Drawing.Point(18, 164)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(179, 16)
        Me.Label5.TabIndex = 88
        Me.Label5.Text = "Finger Acceptance Flexibility"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.Label10.Location = New System.Drawing.Point(18, 123)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(43, 16)
        Me.Label10.TabIndex = 66
        Me.Label10.Text = "Serial"
        '
        'txtSerial
        '
        Me.txtSerial.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Overwrite
        Me.txtSerial.Location = New System.Drawing.Point(396, 117)
        Me.txtSerial.Mask = "00-00-00-000"
        Me.txtSerial.Name = "txtSerial"
        Me.txtSerial.Size = New System.Drawing.Size(101, 22)
        Me.txtSerial.TabIndex = 0
        '
        'txtWrong_Finger
        '
        Me.txtWrong_Finger.Location = New System.Drawing.Point(395, 217)
        Me.txtWrong_Finger.MaxLength = 10
        Me.txtWrong_Finger.Name = "txtWrong_Finger"
        Me.txtWrong_Finger.Size = New System.Drawing.Size(102, 22)
        Me.txtWrong_Finger.TabIndex = 2
        '
        'chkSend_Wrong_Finger
        '
        Me.chkSend_Wrong_Finger.AutoSize = True
        Me.chkSend_Wrong_Finger.BackColor = System.Drawing.SystemColors.Control
        Me.chkSend_Wrong_Finger.Location = New System.Drawing.Point(18, 219)
        Me.chkSend_Wrong_Finger.Name = "chkSend_Wrong_Finger"
        Me.chkSend_Wrong_Finger.Size = New System.Drawing.Size(207, 20)
        Me.chkSend_Wrong_Finger.TabIndex = 1
        Me.chkSend_Wrong_Finger.Text = "Send this ID for unknown finger"
        Me.chkSend_Wrong_Finger.UseVisualStyleBackColor = True
        '
        'gbKeypadBio
        '
        Me.gbKeypadBio.BackColor = System.Drawing.SystemColors.Control
        Me.gbKeypadBio.Controls.Add(Me.txtB)
        Me.gbKeypadBio.Controls.Add(Me.cboxEntryModeBio)
        Me.gbKeypadBio.Controls.Add(Me.txtA)
        Me.gbKeypadBio.Controls.Add(Me.lblEntryMode)
        Me.gbKeypadBio.Controls.Add(Me.chkSendB)
        Me.gbKeypadBio.Controls.Add(Me.chkSend_A)
        Me.gbKeypadBio.Controls.Add(Me.txtWrong_Code)
        Me.gbKeypadBio.Controls.Add(Me.chkSend_Wrong_Code)
        Me.gbKeypadBio.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gbKeypadBio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.gbKeypadBio.Location = New System.Drawing.Point(14, 294)
        Me.gbKeypadBio.Name = "gbKeypadBio"
        Me.gbKeypadBio.Size = New System.Drawing.Size(495, 129)
        Me.gbKeypadBio.TabIndex = 67
        Me.gbKeypadBio.TabStop = False
        '
        'txtB
        '
        Me.txtB.Location = New System.Drawing.Point(380, 98)
        Me.txtB.MaxLength = 10
        Me.txtB.Name = "txtB"
        Me.txtB.Size = New System.Drawing.Size(102, 22)
        Me.txtB.TabIndex = 8
        '
        'cboxEntryModeBio
        '
        Me.cboxEntryModeBio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxEntryModeBio.FormattingEnabled = True
        Me.cboxEntryModeBio.Location = New System.Drawing.Point(279, 16)
        Me.cboxEntryModeBio.Name = "cboxEntryModeBio"
        Me.cboxEntryModeBio.Size = New System.Drawing.Size(202, 24)
        Me.cboxEntryModeBio.TabIndex = 0
        '
        'txtA
        '
        Me.txtA.Location = New System.Drawing.Point(380, 72)
        Me.txtA.MaxLength = 10
        Me.txtA.Name = "txtA"
        Me.txtA.Size = New System.Drawing.Size(102, 22)
        Me.txtA.TabIndex = 6
        '
        'lblEntryMode
        '
        Me.lblEntryMode.AutoSize = True
        Me.lblEntryMode.BackColor = System.Drawing.SystemColors.Control
        Me.lblEntryMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.lblEntryMode.Location = New System.Drawing.Point(4, 27)
        Me.lblEntryMode.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblEntryMode.Name = "lblEntryMode"
        Me.lblEntryMode.Size = New System.Drawing.Size(76, 16)
        Me.lblEntryMode.TabIndex = 91
        Me.lblEntryMode.Text = "Entry mode"
        '
        'chkSendB
        '
        Me.chkSendB.AutoSize = True
        Me.chkSendB.BackColor = System.Drawing.SystemColors.Control
        Me.chkSendB.Location = New System.Drawing.Point(7, 100)
        Me.chkSendB.Name = "chkSendB"
        Me.chkSendB.Size = New System.Drawing.Size(167, 20)
        Me.chkSendB.TabIndex = 7
        Me.chkSendB.Text = "Send this ID for button B"
        Me.chkSendB.UseVisualStyleBackColor = True
        '
        'chkSend_A
        '
        Me.chkSend_A.AutoSize = True
        Me.chkSend_A.BackColor = System.Drawing.SystemColors.Control
        Me.chkSend_A.Location = New System.Drawing.Point(7, 74)
        Me.chkSend_A.Name = "chkSend_A"
        Me.chkSend_A.Size = New System.Drawing.Size(167, 20)
        Me.chkSend_A.TabIndex = 5
        Me.chkSend_A.Text = "Send this ID for button A"
        Me.chkSend_A.UseVisualStyleBackColor = True
        '
        'txtWrong_Code
        '
        Me.txtWrong_Code.Location = New System.Drawing.Point(380, 46)
        Me.txtWrong_Code.MaxLength = 10
        Me.txtWrong_Code.Name = "txtWrong_Code"
        Me.txtWrong_Code.Size = New System.Drawing.Size(102, 22)
        Me.txtWrong_Code.TabIndex = 4
        '
        'chkSend_Wrong_Code
        '
        Me.chkSend_Wrong_Code.AutoSize = True
        Me.chkSend_Wrong_Code.BackColor = System.Drawing.SystemColors.Control
        Me.chkSend_Wrong_Code.Location = New System.Drawing.Point(7, 48)
        Me.chkSend_Wrong_Code.Name = "chkSend_Wrong_Code"
        Me.chkSend_Wrong_Code.Size = New System.Drawing.Size(227, 20)
        Me.chkSend_Wrong_Code.TabIndex = 3
        Me.chkSend_Wrong_Code.Text = "Send this ID for unknown keycode"
        Me.chkSend_Wrong_Code.UseVisualStyleBackColor = True
        '
        'cbWiegandOutput
        '
        Me.cbWiegandOutput.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWiegandOutput.FormattingEnabled = True
        Me.cbWiegandOutput.Location = New System.Drawing.Point(196, 87)
        Me.cbWiegandOutput.Name = "cbWiegandOutput"
        Me.cbWiegandOutput.Size = New System.Drawing.Size(301, 24)
        Me.cbWiegandOutput.TabIndex = 100
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(18, 95)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 16)
        Me.Label2.TabIndex = 101
        Me.Label2.Text = "Wiegand output"
        '
        'cbBacklightKeypad
        '
        Me.cbBacklightKeypad.AutoSize = True
        Me.cbBacklightKeypad.Location = New System.Drawing.Point(18, 275)
        Me.cbBacklightKeypad.Name = "cbBacklightKeypad"
        Me.cbBacklightKeypad.Size = New System.Drawing.Size(132, 20)
        Me.cbBacklightKeypad.TabIndex = 102
        Me.cbBacklightKeypad.Text = "Keypad Backlight"
        Me.cbBacklightKeypad.UseVisualStyleBackColor = True
        '
        'frmReader
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(804, 498)
        Me.Controls.Add(Me.cbBacklightKeypad)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbWiegandOutput)
        Me.Controls.Add(Me.cbBacklight)
        Me.Controls.Add(Me.gbKeypadBio)
        Me.Controls.Add(Me.cbBuzzer)
        Me.Controls.Add(Me.lblWebLink)
        Me.Controls.Add(Me.cboxSensitivity)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtInfo)
        Me.Controls.Add(Me.cboxSecurity)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtSerial)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtWrong_Finger)
        Me.Controls.Add(Me.btnChange)
        Me.Controls.Add(Me.chkSend_Wrong_Finger)
        Me.Controls.Add(Me.cbType)
        Me.Controls.Add(Me.picReader)
        Me.Controls.Add(Me.cbWiegand)
        Me.Controls.Add(Me.Label8)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReader"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.picReader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbKeypadBio.ResumeLayout(False)
        Me.gbKeypadBio.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnChange As System.Windows.Forms.Button
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cbWiegand As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cbType As System.Windows.Forms.ComboBox
    Friend WithEvents picReader As System.Windows.Forms.PictureBox
    Friend WithEvents txtInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents lblWebLink As System.Windows.Forms.LinkLabel
    Friend WithEvents cbBacklight As System.Windows.Forms.CheckBox
    Friend WithEvents cbBuzzer As System.Windows.Forms.CheckBox
    Friend WithEvents cboxSensitivity As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboxSecurity As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtSerial As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtWrong_Finger As System.Windows.Forms.TextBox
    Friend WithEvents chkSend_Wrong_Finger As System.Windows.Forms.CheckBox
    Friend WithEvents gbKeypadBio As System.Windows.Forms.GroupBox
    Friend WithEvents txtB As System.Windows.Forms.TextBox
    Friend WithEvents cboxEntryModeBio As System.Windows.Forms.ComboBox
    Friend WithEvents txtA As System.Windows.Forms.TextBox
    Friend WithEvents lblEntryMode As System.Windows.Forms.Label
    Friend WithEvents chkSendB As System.Windows.Forms.CheckBox
    Friend WithEvents chkSend_A As System.Windows.Forms.CheckBox
    Friend WithEvents txtWrong_Code As System.Windows.Forms.TextBox
    Friend WithEvents chkSend_Wrong_Code As System.Windows.Forms.CheckBox
    Friend WithEvents cbWiegandOutput As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbBacklightKeypad As System.Windows.Forms.CheckBox
End Class
