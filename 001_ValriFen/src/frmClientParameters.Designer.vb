<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmClientParameters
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmClientParameters))
        Me.btnChange = New System.Windows.Forms.Button
        Me.chkUseCache = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'btnChange
        '
        Me.btnChange.Location = New System.Drawing.Point(93, 75)
        Me.btnChange.Name = "btnChange"
        Me.btnChange.Size = New System.Drawing.Size(109, 73)
        Me.btnChange.TabIndex = 6
        Me.btnChange.Text = "Save && Exit"
        Me.btnChange.UseVisualStyleBackColor = True
        '
        'chkUseCache
        '
        Me.chkUseCache.AutoSize = True
        Me.chkUseCache.Location = New System.Drawing.Point(23, 28)
        Me.chkUseCache.Name = "chkUseCache"
        Me.chkUseCache.Size = New System.Drawing.Size(133, 17)
        Me.chkUseCache.TabIndex = 16
        Me.chkUseCache.Text = "Use Cache for Servers"
        Me.chkUseCache.UseVisualStyleBackColor = True
        '
        'frmClientParameters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(278, 173)
        Me.Controls.Add(Me.chkUseCache)
        Me.Controls.Add(Me.btnChange)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmClientParameters"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Client parameters"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnChange As System.Windows.Forms.Button
    Friend WithEvents chkUseCache As System.Windows.Forms.CheckBox
End Class
