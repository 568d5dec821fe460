<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReadersMemory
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
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.dgvReaders = New System.Windows.Forms.DataGridView()
        Me.colPortal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSpace = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReader = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUsers = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblTimeOut = New System.Windows.Forms.Label()
        Me.tmrTimeOut = New System.Windows.Forms.Timer(Me.components)
        CType(Me.dgvReaders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(13, 13)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(144, 41)
        Me.btnRefresh.TabIndex = 0
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'dgvReaders
        '
        Me.dgvReaders.AllowUserToAddRows = False
        Me.dgvReaders.AllowUserToDeleteRows = False
        Me.dgvReaders.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgvReaders.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvReaders.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvReaders.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPortal, Me.colSpace, Me.colReader, Me.colUsers})
        Me.dgvReaders.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.dgvReaders.Location = New System.Drawing.Point(0, 67)
        Me.dgvReaders.MultiSelect = False
        Me.dgvReaders.Name = "dgvReaders"
        Me.dgvReaders.ReadOnly = True
        Me.dgvReaders.RowHeadersVisible = False
        Me.dgvReaders.Size = New System.Drawing.Size(560, 300)
        Me.dgvReaders.TabIndex = 1
        '
        'colPortal
        '
        Me.colPortal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colPortal.HeaderText = "Portal"
        Me.colPortal.Name = "colPortal"
        Me.colPortal.ReadOnly = True
        '
        'colSpace
        '
        Me.colSpace.HeaderText = ""
        Me.colSpace.Name = "colSpace"
        Me.colSpace.ReadOnly = True
        Me.colSpace.Width = 20
        '
        'colReader
        '
        Me.colReader.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colReader.HeaderText = "Reader"
        Me.colReader.Name = "colReader"
        Me.colReader.ReadOnly = True
        '
        'colUsers
        '
        Me.colUsers.HeaderText = "Enrolled fingers"
        Me.colUsers.Name = "colUsers"
        Me.colUsers.ReadOnly = True
        Me.colUsers.Width = 130
        '
        'lblTimeOut
        '
        Me.lblTimeOut.AutoSize = True
        Me.lblTimeOut.BackColor = System.Drawing.Color.White
        Me.lblTimeOut.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTimeOut.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.lblTimeOut.Location = New System.Drawing.Point(480, 20)
        Me.lblTimeOut.Name = "lblTimeOut"
        Me.lblTimeOut.Size = New System.Drawing.Size(32, 26)
        Me.lblTimeOut.TabIndex = 2
        Me.lblTimeOut.Tag = ""
        Me.lblTimeOut.Text = "30"
        Me.lblTimeOut.Visible = False
        '
        'tmrTimeOut
        '
        Me.tmrTimeOut.Interval = 1
        '
        'frmReadersMemory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 367)
        Me.Controls.Add(Me.lblTimeOut)
        Me.Controls.Add(Me.dgvReaders)
        Me.Controls.Add(Me.btnRefresh)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReadersMemory"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Memory status"
        CType(Me.dgvReaders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents dgvReaders As System.Windows.Forms.DataGridView
    Friend WithEvents colPortal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSpace As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colReader As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUsers As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblTimeOut As System.Windows.Forms.Label
    Friend WithEvents tmrTimeOut As System.Windows.Forms.Timer
End Class
