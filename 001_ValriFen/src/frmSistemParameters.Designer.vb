<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSistemParameters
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboxKey_Lenght = New System.Windows.Forms.ComboBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.chkNetworkDefault = New System.Windows.Forms.CheckBox()
        Me.lblFOCInfo = New System.Windows.Forms.Label()
        Me.chbFOCMode = New System.Windows.Forms.CheckBox()
        Me.lblPercent = New System.Windows.Forms.Label()
        Me.pbDeleteAllFingers = New System.Windows.Forms.ProgressBar()
        Me.btnDeleteAllFingers = New System.Windows.Forms.Button()
        Me.gbCardType = New System.Windows.Forms.GroupBox()
        Me.rbNXT = New System.Windows.Forms.RadioButton()
        Me.chkConvert7Bytes = New System.Windows.Forms.CheckBox()
        Me.rbMIFARE = New System.Windows.Forms.RadioButton()
        Me.lblInfoCardType = New System.Windows.Forms.Label()
        Me.rbAWID = New System.Windows.Forms.RadioButton()
        Me.rbHID = New System.Windows.Forms.RadioButton()
        Me.rbEM = New System.Windows.Forms.RadioButton()
        Me.gbCardType.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(22, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Keycode length"
        '
        'cboxKey_Lenght
        '
        Me.cboxKey_Lenght.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxKey_Lenght.Location = New System.Drawing.Point(226, 16)
        Me.cboxKey_Lenght.MaxLength = 1
        Me.cboxKey_Lenght.Name = "cboxKey_Lenght"
        Me.cboxKey_Lenght.Size = New System.Drawing.Size(83, 24)
        Me.cboxKey_Lenght.TabIndex = 0
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.SystemColors.Control
        Me.btnSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnSave.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnSave.FlatAppearance.BorderSize = 0
        Me.btnSave.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnSave.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Black
        Me.btnSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSave.Location = New System.Drawing.Point(215, 413)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(94, 73)
        Me.btnSave.TabIndex = 5
        Me.btnSave.Text = "Save && Exit"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'chkNetworkDefault
        '
        Me.chkNetworkDefault.AutoSize = True
        Me.chkNetworkDefault.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkNetworkDefault.Location = New System.Drawing.Point(12, 59)
        Me.chkNetworkDefault.Name = "chkNetworkDefault"
        Me.chkNetworkDefault.Size = New System.Drawing.Size(243, 20)
        Me.chkNetworkDefault.TabIndex = 9
        Me.chkNetworkDefault.Text = "Use default PC network adapter only"
        Me.chkNetworkDefault.UseVisualStyleBackColor = True
        '
        'lblFOCInfo
        '
        Me.lblFOCInfo.AutoSize = True
        Me.lblFOCInfo.BackColor = System.Drawing.SystemColors.Info
        Me.lblFOCInfo.Location = New System.Drawing.Point(12, 116)
        Me.lblFOCInfo.Name = "lblFOCInfo"
        Me.lblFOCInfo.Size = New System.Drawing.Size(70, 16)
        Me.lblFOCInfo.TabIndex = 22
        Me.lblFOCInfo.Text = "lblFOCInfo"
        '
        'chbFOCMode
        '
        Me.chbFOCMode.AutoSize = True
        Me.chbFOCMode.Location = New System.Drawing.Point(12, 93)
        Me.chbFOCMode.Name = "chbFOCMode"
        Me.chbFOCMode.Size = New System.Drawing.Size(111, 20)
        Me.chbFOCMode.TabIndex = 21
        Me.chbFOCMode.Text = "chbFOCMode"
        Me.chbFOCMode.UseVisualStyleBackColor = True
        '
        'lblPercent
        '
        Me.lblPercent.AutoSize = True
        Me.lblPercent.Location = New System.Drawing.Point(286, 184)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(41, 16)
        Me.lblPercent.TabIndex = 25
        Me.lblPercent.Text = "100%"
        Me.lblPercent.Visible = False
        '
        'pbDeleteAllFingers
        '
        Me.pbDeleteAllFingers.Location = New System.Drawing.Point(226, 203)
        Me.pbDeleteAllFingers.Name = "pbDeleteAllFingers"
        Me.pbDeleteAllFingers.Size = New System.Drawing.Size(280, 23)
        Me.pbDeleteAllFingers.TabIndex = 24
        Me.pbDeleteAllFingers.Visible = False
        '
        'btnDeleteAllFingers
        '
        Me.btnDeleteAllFingers.Location = New System.Drawing.Point(10, 182)
        Me.btnDeleteAllFingers.Name = "btnDeleteAllFingers"
        Me.btnDeleteAllFingers.Size = New System.Drawing.Size(202, 51)
        Me.btnDeleteAllFingers.TabIndex = 23
        Me.btnDeleteAllFingers.Text = "btnDeleteAllFingers"
        Me.btnDeleteAllFingers.UseVisualStyleBackColor = True
        '
        'gbCardType
        '
        Me.gbCardType.Controls.Add(Me.rbNXT)
        Me.gbCardType.Controls.Add(Me.chkConvert7Bytes)
        Me.gbCardType.Controls.Add(Me.rbMIFARE)
        Me.gbCardType.Controls.Add(Me.lblInfoCardType)
        Me.gbCardType.Controls.Add(Me.rbAWID)
        Me.gbCardType.Controls.Add(Me.rbHID)
        Me.gbCardType.Controls.Add(Me.rbEM)
        Me.gbCardType.Location = New System.Drawing.Point(5, 247)
        Me.gbCardType.Name = "gbCardType"
        Me.gbCardType.Size = New System.Drawing.Size(511, 152)
        Me.gbCardType.TabIndex = 26
        Me.gbCardType.TabStop = False
        Me.gbCardType.Text = "gbCardType"
        '
        'rbNXT
        '
        Me.rbNXT.AutoSize = True
        Me.rbNXT.Location = New System.Drawing.Point(352, 28)
        Me.rbNXT.Name = "rbNXT"
        Me.rbNXT.Size = New System.Drawing.Size(53, 20)
        Me.rbNXT.TabIndex = 7
        Me.rbNXT.TabStop = True
        Me.rbNXT.Tag = "16"
        Me.rbNXT.Text = "NXT"
        Me.rbNXT.UseVisualStyleBackColor = True
        '
        'chkConvert7Bytes
        '
        Me.chkConvert7Bytes.AutoSize = True
        Me.chkConvert7Bytes.Enabled = False
        Me.chkConvert7Bytes.Location = New System.Drawing.Point(20, 55)
        Me.chkConvert7Bytes.Name = "chkConvert7Bytes"
        Me.chkConvert7Bytes.Size = New System.Drawing.Size(135, 20)
        Me.chkConvert7Bytes.TabIndex = 6
        Me.chkConvert7Bytes.Text = "chkConvert7Bytes"
        Me.chkConvert7Bytes.UseVisualStyleBackColor = True
        '
        'rbMIFARE
        '
        Me.rbMIFARE.AutoSize = True
        Me.rbMIFARE.Location = New System.Drawing.Point(91, 28)
        Me.rbMIFARE.Name = "rbMIFARE"
        Me.rbMIFARE.Size = New System.Drawing.Size(76, 20)
        Me.rbMIFARE.TabIndex = 5
        Me.rbMIFARE.TabStop = True
        Me.rbMIFARE.Text = "MIFARE"
        Me.rbMIFARE.UseVisualStyleBackColor = True
        '
        'lblInfoCardType
        '
        Me.lblInfoCardType.AutoSize = True
        Me.lblInfoCardType.BackColor = System.Drawing.SystemColors.Info
        Me.lblInfoCardType.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblInfoCardType.Location = New System.Drawing.Point(3, 133)
        Me.lblInfoCardType.Name = "lblInfoCardType"
        Me.lblInfoCardType.Size = New System.Drawing.Size(104, 16)
        Me.lblInfoCardType.TabIndex = 1
        Me.lblInfoCardType.Text = "lblInfoCardType"
        '
        'rbAWID
        '
        Me.rbAWID.AutoSize = True
        Me.rbAWID.Location = New System.Drawing.Point(266, 28)
        Me.rbAWID.Name = "rbAWID"
        Me.rbAWID.Size = New System.Drawing.Size(61, 20)
        Me.rbAWID.TabIndex = 4
        Me.rbAWID.TabStop = True
        Me.rbAWID.Tag = "8"
        Me.rbAWID.Text = "AWID"
        Me.rbAWID.UseVisualStyleBackColor = True
        '
        'rbHID
        '
        Me.rbHID.AutoSize = True
        Me.rbHID.Location = New System.Drawing.Point(192, 28)
        Me.rbHID.Name = "rbHID"
        Me.rbHID.Size = New System.Drawing.Size(49, 20)
        Me.rbHID.TabIndex = 3
        Me.rbHID.TabStop = True
        Me.rbHID.Tag = "4"
        Me.rbHID.Text = "HID"
        Me.rbHID.UseVisualStyleBackColor = True
        '
        'rbEM
        '
        Me.rbEM.AutoSize = True
        Me.rbEM.Location = New System.Drawing.Point(20, 28)
        Me.rbEM.Name = "rbEM"
        Me.rbEM.Size = New System.Drawing.Size(46, 20)
        Me.rbEM.TabIndex = 2
        Me.rbEM.TabStop = True
        Me.rbEM.Tag = "1"
        Me.rbEM.Text = "EM"
        Me.rbEM.UseVisualStyleBackColor = True
        '
        'frmSistemParameters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(518, 498)
        Me.Controls.Add(Me.gbCardType)
        Me.Controls.Add(Me.lblPercent)
        Me.Controls.Add(Me.pbDeleteAllFingers)
        Me.Controls.Add(Me.btnDeleteAllFingers)
        Me.Controls.Add(Me.lblFOCInfo)
        Me.Controls.Add(Me.chbFOCMode)
        Me.Controls.Add(Me.chkNetworkDefault)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.cboxKey_Lenght)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSistemParameters"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "System Parameters"
        Me.gbCardType.ResumeLayout(False)
        Me.gbCardType.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboxKey_Lenght As System.Windows.Forms.ComboBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents chkNetworkDefault As System.Windows.Forms.CheckBox
    Friend WithEvents lblFOCInfo As System.Windows.Forms.Label
    Friend WithEvents chbFOCMode As System.Windows.Forms.CheckBox
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents pbDeleteAllFingers As System.Windows.Forms.ProgressBar
    Friend WithEvents btnDeleteAllFingers As System.Windows.Forms.Button
    Friend WithEvents gbCardType As System.Windows.Forms.GroupBox
    Friend WithEvents lblInfoCardType As System.Windows.Forms.Label
    Friend WithEvents rbAWID As System.Windows.Forms.RadioButton
    Friend WithEvents rbHID As System.Windows.Forms.RadioButton
    Friend WithEvents rbEM As System.Windows.Forms.RadioButton
    Friend WithEvents rbMIFARE As System.Windows.Forms.RadioButton
    Friend WithEvents chkConvert7Bytes As System.Windows.Forms.CheckBox
    Friend WithEvents rbNXT As System.Windows.Forms.RadioButton
End Class
