<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCamera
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.picPreview = New System.Windows.Forms.PictureBox()
        Me.btnTake = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.tmrPreview = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picPreview
        '
        Me.picPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picPreview.Location = New System.Drawing.Point(12, 12)
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Size = New System.Drawing.Size(322, 242)
        Me.picPreview.TabIndex = 0
        Me.picPreview.TabStop = False
        '
        'btnTake
        '
        Me.btnTake.Location = New System.Drawing.Point(12, 264)
        Me.btnTake.Name = "btnTake"
        Me.btnTake.Size = New System.Drawing.Size(150, 36)
        Me.btnTake.TabIndex = 1
        Me.btnTake.Text = "Take photo"
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(184, 264)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(150, 36)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        '
        'tmrPreview
        '
        Me.tmrPreview.Enabled = True
        Me.tmrPreview.Interval = 100
        '
        'frmCamera
        '
        Me.AcceptButton = Me.btnTake
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(346, 312)
        Me.Controls.Add(Me.picPreview)
        Me.Controls.Add(Me.btnTake)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCamera"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Webcam"
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents picPreview As System.Windows.Forms.PictureBox
    Friend WithEvents btnTake As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents tmrPreview As System.Windows.Forms.Timer
End Class
