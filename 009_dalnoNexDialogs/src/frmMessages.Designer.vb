<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMessages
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMessages))
		Me.frmOK = New System.Windows.Forms.Button()
		Me.lblHeading = New System.Windows.Forms.Label()
		Me.cmdSave = New System.Windows.Forms.Button()
		Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
		Me.lbMessages = New System.Windows.Forms.ListBox()
		Me.SuspendLayout()
		'
		'frmOK
		'
		Me.frmOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.frmOK.Location = New System.Drawing.Point(12, 229)
		Me.frmOK.Name = "frmOK"
		Me.frmOK.Size = New System.Drawing.Size(75, 23)
		Me.frmOK.TabIndex = 0
		Me.frmOK.Text = "OK"
		Me.frmOK.UseVisualStyleBackColor = True
		'
		'lblHeading
		'
		Me.lblHeading.AutoSize = True
		Me.lblHeading.Location = New System.Drawing.Point(13, 6)
		Me.lblHeading.Name = "lblHeading"
		Me.lblHeading.Size = New System.Drawing.Size(47, 13)
		Me.lblHeading.TabIndex = 2
		Me.lblHeading.Text = "Heading"
		'
		'cmdSave
		'
		Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdSave.Location = New System.Drawing.Point(94, 228)
		Me.cmdSave.Name = "cmdSave"
		Me.cmdSave.Size = New System.Drawing.Size(75, 23)
		Me.cmdSave.TabIndex = 3
		Me.cmdSave.Text = "Save..."
		Me.cmdSave.UseVisualStyleBackColor = True
		'
		'lbMessages
		'
		Me.lbMessages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lbMessages.FormattingEnabled = True
		Me.lbMessages.Location = New System.Drawing.Point(12, 32)
		Me.lbMessages.Name = "lbMessages"
		Me.lbMessages.Size = New System.Drawing.Size(560, 186)
		Me.lbMessages.TabIndex = 4
		'
		'frmMessages
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(584, 264)
		Me.Controls.Add(Me.lbMessages)
		Me.Controls.Add(Me.cmdSave)
		Me.Controls.Add(Me.lblHeading)
		Me.Controls.Add(Me.frmOK)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "frmMessages"
		Me.Text = "Error Messages"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents frmOK As System.Windows.Forms.Button
	Friend WithEvents lblHeading As System.Windows.Forms.Label
	Friend WithEvents cmdSave As System.Windows.Forms.Button
	Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
	Friend WithEvents lbMessages As System.Windows.Forms.ListBox
End Class
