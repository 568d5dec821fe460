<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUsersFilter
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
        Me.chkAccessLevel = New System.Windows.Forms.CheckBox()
        Me.cbAL = New System.Windows.Forms.ComboBox()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.cbDepartment = New System.Windows.Forms.ComboBox()
        Me.chkDepartment = New System.Windows.Forms.CheckBox()
        Me.cbWorkgroup = New System.Windows.Forms.ComboBox()
        Me.chkWorkgroup = New System.Windows.Forms.CheckBox()
        Me.dtpValidStart = New System.Windows.Forms.DateTimePicker()
        Me.chkValid = New System.Windows.Forms.CheckBox()
        Me.dtpValidEnd = New System.Windows.Forms.DateTimePicker()
        Me.chkExpire = New System.Windows.Forms.CheckBox()
        Me.panelStart = New System.Windows.Forms.Panel()
        Me.rbStartBefore = New System.Windows.Forms.RadioButton()
        Me.rbStartAfter = New System.Windows.Forms.RadioButton()
        Me.panelExpire = New System.Windows.Forms.Panel()
        Me.rbEndBefore = New System.Windows.Forms.RadioButton()
        Me.rbEndAfter = New System.Windows.Forms.RadioButton()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.chkName = New System.Windows.Forms.CheckBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.panelStart.SuspendLayout()
        Me.panelExpire.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkAccessLevel
        '
        Me.chkAccessLevel.AutoSize = True
        Me.chkAccessLevel.Location = New System.Drawing.Point(12, 42)
        Me.chkAccessLevel.Name = "chkAccessLevel"
        Me.chkAccessLevel.Size = New System.Drawing.Size(108, 20)
        Me.chkAccessLevel.TabIndex = 0
        Me.chkAccessLevel.Text = "Access Level"
        Me.chkAccessLevel.UseVisualStyleBackColor = True
        '
        'cbAL
        '
        Me.cbAL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAL.FormattingEnabled = True
        Me.cbAL.Location = New System.Drawing.Point(197, 40)
        Me.cbAL.Margin = New System.Windows.Forms.Padding(4)
        Me.cbAL.Name = "cbAL"
        Me.cbAL.Size = New System.Drawing.Size(278, 24)
        Me.cbAL.Sorted = True
        Me.cbAL.TabIndex = 1
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(287, 286)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(188, 41)
        Me.btnApply.TabIndex = 2
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'cbDepartment
        '
        Me.cbDepartment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDepartment.FormattingEnabled = True
        Me.cbDepartment.Location = New System.Drawing.Point(197, 72)
        Me.cbDepartment.Margin = New System.Windows.Forms.Padding(4)
        Me.cbDepartment.Name = "cbDepartment"
        Me.cbDepartment.Size = New System.Drawing.Size(278, 24)
        Me.cbDepartment.Sorted = True
        Me.cbDepartment.TabIndex = 4
        '
        'chkDepartment
        '
        Me.chkDepartment.AutoSize = True
        Me.chkDepartment.Location = New System.Drawing.Point(12, 74)
        Me.chkDepartment.Name = "chkDepartment"
        Me.chkDepartment.Size = New System.Drawing.Size(97, 20)
        Me.chkDepartment.TabIndex = 3
        Me.chkDepartment.Text = "Department"
        Me.chkDepartment.UseVisualStyleBackColor = True
        '
        'cbWorkgroup
        '
        Me.cbWorkgroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWorkgroup.FormattingEnabled = True
        Me.cbWorkgroup.Location = New System.Drawing.Point(197, 104)
        Me.cbWorkgroup.Margin = New System.Windows.Forms.Padding(4)
        Me.cbWorkgroup.Name = "cbWorkgroup"
        Me.cbWorkgroup.Size = New System.Drawing.Size(278, 24)
        Me.cbWorkgroup.Sorted = True
        Me.cbWorkgroup.TabIndex = 6
        '
        'chkWorkgroup
        '
        Me.chkWorkgroup.AutoSize = True
        Me.chkWorkgroup.Location = New System.Drawing.Point(12, 106)
        Me.chkWorkgroup.Name = "chkWorkgroup"
        Me.chkWorkgroup.Size = New System.Drawing.Size(94, 20)
        Me.chkWorkgroup.TabIndex = 5
        Me.chkWorkgroup.Text = "Workgroup"
        Me.chkWorkgroup.UseVisualStyleBackColor = True
        '
        'dtpValidStart
        '
        Me.dtpValidStart.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpValidStart.Location = New System.Drawing.Point(152, 16)
        Me.dtpValidStart.Margin = New System.Windows.Forms.Padding(4)
        Me.dtpValidStart.MaxDate = New Date(2099, 12, 31, 0, 0, 0, 0)
        Me.dtpValidStart.MinDate = New Date(2010, 1, 1, 0, 0, 0, 0)
        Me.dtpValidStart.Name = "dtpValidStart"
        Me.dtpValidStart.Size = New System.Drawing.Size(120, 22)
        Me.dtpValidStart.TabIndex = 7
        Me.dtpValidStart.Value = New Date(2010, 1, 1, 0, 0, 0, 0)
        '
        'chkValid
        '
        Me.chkValid.AutoSize = True
        Me.chkValid.Location = New System.Drawing.Point(12, 155)
        Me.chkValid.Name = "chkValid"
        Me.chkValid.Size = New System.Drawing.Size(106, 20)
        Me.chkValid.TabIndex = 8
        Me.chkValid.Text = "Validity starts"
        Me.chkValid.UseVisualStyleBackColor = True
        '
        'dtpValidEnd
        '
        Me.dtpValidEnd.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpValidEnd.Location = New System.Drawing.Point(152, 13)
        Me.dtpValidEnd.Margin = New System.Windows.Forms.Padding(4)
        Me.dtpValidEnd.MaxDate = New Date(2099, 12, 31, 0, 0, 0, 0)
        Me.dtpValidEnd.MinDate = New Date(2009, 12, 31, 0, 0, 0, 0)
        Me.dtpValidEnd.Name = "dtpValidEnd"
        Me.dtpValidEnd.Size = New System.Drawing.Size(120, 22)
        Me.dtpValidEnd.TabIndex = 9
        Me.dtpValidEnd.Value = New Date(2010, 1, 1, 0, 0, 0, 0)
        '
        'chkExpire
        '
        Me.chkExpire.AutoSize = True
        Me.chkExpire.Location = New System.Drawing.Point(12, 216)
        Me.chkExpire.Name = "chkExpire"
        Me.chkExpire.Size = New System.Drawing.Size(118, 20)
        Me.chkExpire.TabIndex = 10
        Me.chkExpire.Text = "Validity expires"
        Me.chkExpire.UseVisualStyleBackColor = True
        '
        'panelStart
        '
        Me.panelStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelStart.Controls.Add(Me.rbStartBefore)
        Me.panelStart.Controls.Add(Me.rbStartAfter)
        Me.panelStart.Controls.Add(Me.dtpValidStart)
        Me.panelStart.Location = New System.Drawing.Point(197, 136)
        Me.panelStart.Name = "panelStart"
        Me.panelStart.Size = New System.Drawing.Size(278, 54)
        Me.panelStart.TabIndex = 11
        '
        'rbStartBefore
        '
        Me.rbStartBefore.AutoSize = True
        Me.rbStartBefore.Location = New System.Drawing.Point(3, 29)
        Me.rbStartBefore.Name = "rbStartBefore"
        Me.rbStartBefore.Size = New System.Drawing.Size(66, 20)
        Me.rbStartBefore.TabIndex = 1
        Me.rbStartBefore.Text = "Before"
        Me.rbStartBefore.UseVisualStyleBackColor = True
        '
        'rbStartAfter
        '
        Me.rbStartAfter.AutoSize = True
        Me.rbStartAfter.Checked = True
        Me.rbStartAfter.Location = New System.Drawing.Point(3, 3)
        Me.rbStartAfter.Name = "rbStartAfter"
        Me.rbStartAfter.Size = New System.Drawing.Size(53, 20)
        Me.rbStartAfter.TabIndex = 0
        Me.rbStartAfter.TabStop = True
        Me.rbStartAfter.Text = "After"
        Me.rbStartAfter.UseVisualStyleBackColor = True
        '
        'panelExpire
        '
        Me.panelExpire.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelExpire.Controls.Add(Me.rbEndBefore)
        Me.panelExpire.Controls.Add(Me.rbEndAfter)
        Me.panelExpire.Controls.Add(Me.dtpValidEnd)
        Me.panelExpire.Location = New System.Drawing.Point(197, 198)
        Me.panelExpire.Name = "panelExpire"
        Me.panelExpire.Size = New System.Drawing.Size(278, 54)
        Me.panelExpire.TabIndex = 12
        '
        'rbEndBefore
        '
        Me.rbEndBefore.AutoSize = True
        Me.rbEndBefore.Location = New System.Drawing.Point(3, 29)
        Me.rbEndBefore.Name = "rbEndBefore"
        Me.rbEndBefore.Size = New System.Drawing.Size(66, 20)
        Me.rbEndBefore.TabIndex = 1
        Me.rbEndBefore.Text = "Before"
        Me.rbEndBefore.UseVisualStyleBackColor = True
        '
        'rbEndAfter
        '
        Me.rbEndAfter.AutoSize = True
        Me.rbEndAfter.Checked = True
        Me.rbEndAfter.Location = New System.Drawing.Point(3, 3)
        Me.rbEndAfter.Name = "rbEndAfter"
        Me.rbEndAfter.Size = New System.Drawing.Size(53, 20)
        Me.rbEndAfter.TabIndex = 0
        Me.rbEndAfter.TabStop = True
        Me.rbEndAfter.Text = "After"
        Me.rbEndAfter.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(12, 286)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(96, 41)
        Me.btnClear.TabIndex = 17
        Me.btnClear.Text = "Clear all"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'chkName
        '
        Me.chkName.AutoSize = True
        Me.chkName.Location = New System.Drawing.Point(12, 12)
        Me.chkName.Name = "chkName"
        Me.chkName.Size = New System.Drawing.Size(64, 20)
        Me.chkName.TabIndex = 18
        Me.chkName.Text = "Name"
        Me.chkName.UseVisualStyleBackColor = True
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(197, 10)
        Me.txtName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtName.MaxLength = 40
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(278, 22)
        Me.txtName.TabIndex = 19
        '
        'frmUsersFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(491, 343)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.chkName)
        Me.Controls.Add(Me.panelExpire)
        Me.Controls.Add(Me.panelStart)
        Me.Controls.Add(Me.cbWorkgroup)
        Me.Controls.Add(Me.cbDepartment)
        Me.Controls.Add(Me.cbAL)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.chkExpire)
        Me.Controls.Add(Me.chkValid)
        Me.Controls.Add(Me.chkWorkgroup)
        Me.Controls.Add(Me.chkDepartment)
        Me.Controls.Add(Me.chkAccessLevel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmUsersFilter"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Users Filter"
        Me.panelStart.ResumeLayout(False)
        Me.panelStart.PerformLayout()
        Me.panelExpire.ResumeLayout(False)
        Me.panelExpire.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkAccessLevel As System.Windows.Forms.CheckBox
    Private WithEvents cbAL As System.Windows.Forms.ComboBox
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Private WithEvents cbDepartment As System.Windows.Forms.ComboBox
    Friend WithEvents chkDepartment As System.Windows.Forms.CheckBox
    Private WithEvents cbWorkgroup As System.Windows.Forms.ComboBox
    Friend WithEvents chkWorkgroup As System.Windows.Forms.CheckBox
    Friend WithEvents dtpValidStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkValid As System.Windows.Forms.CheckBox
    Friend WithEvents dtpValidEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkExpire As System.Windows.Forms.CheckBox
    Friend WithEvents panelStart As System.Windows.Forms.Panel
    Friend WithEvents rbStartBefore As System.Windows.Forms.RadioButton
    Friend WithEvents rbStartAfter As System.Windows.Forms.RadioButton
    Friend WithEvents panelExpire As System.Windows.Forms.Panel
    Friend WithEvents rbEndBefore As System.Windows.Forms.RadioButton
    Friend WithEvents rbEndAfter As System.Windows.Forms.RadioButton
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents chkName As System.Windows.Forms.CheckBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
End Class
