<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLocateProjectedSystem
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
        Me.lblSrcY = New System.Windows.Forms.Label
        Me.lblSrcX = New System.Windows.Forms.Label
        Me.txtSrcY = New System.Windows.Forms.TextBox
        Me.txtSrcX = New System.Windows.Forms.TextBox
        Me.lstResults = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdListProjectedSystems = New System.Windows.Forms.Button
        Me.cmdDetailsForSelected = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblSrcY
        '
        Me.lblSrcY.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSrcY.Location = New System.Drawing.Point(81, 68)
        Me.lblSrcY.Name = "lblSrcY"
        Me.lblSrcY.Size = New System.Drawing.Size(82, 13)
        Me.lblSrcY.TabIndex = 24
        Me.lblSrcY.Text = "Latitude"
        Me.lblSrcY.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSrcX
        '
        Me.lblSrcX.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSrcX.Location = New System.Drawing.Point(81, 42)
        Me.lblSrcX.Name = "lblSrcX"
        Me.lblSrcX.Size = New System.Drawing.Size(82, 13)
        Me.lblSrcX.TabIndex = 23
        Me.lblSrcX.Text = "Longitude"
        Me.lblSrcX.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSrcY
        '
        Me.txtSrcY.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtSrcY.Location = New System.Drawing.Point(166, 65)
        Me.txtSrcY.Name = "txtSrcY"
        Me.txtSrcY.Size = New System.Drawing.Size(106, 20)
        Me.txtSrcY.TabIndex = 22
        Me.txtSrcY.Text = "0.0"
        '
        'txtSrcX
        '
        Me.txtSrcX.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtSrcX.Location = New System.Drawing.Point(166, 39)
        Me.txtSrcX.Name = "txtSrcX"
        Me.txtSrcX.Size = New System.Drawing.Size(106, 20)
        Me.txtSrcX.TabIndex = 21
        Me.txtSrcX.Text = "0.0"
        '
        'lstResults
        '
        Me.lstResults.FormattingEnabled = True
        Me.lstResults.Location = New System.Drawing.Point(12, 126)
        Me.lstResults.Name = "lstResults"
        Me.lstResults.Size = New System.Drawing.Size(411, 147)
        Me.lstResults.TabIndex = 25
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(391, 13)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "Enter a decimal latitude and longitude and click the List Projected Systems Butto" & _
            "n"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdClose.Location = New System.Drawing.Point(356, 280)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(67, 23)
        Me.cmdClose.TabIndex = 27
        Me.cmdClose.Text = "Close"
        '
        'cmdListProjectedSystems
        '
        Me.cmdListProjectedSystems.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdListProjectedSystems.Location = New System.Drawing.Point(267, 97)
        Me.cmdListProjectedSystems.Name = "cmdListProjectedSystems"
        Me.cmdListProjectedSystems.Size = New System.Drawing.Size(156, 23)
        Me.cmdListProjectedSystems.TabIndex = 28
        Me.cmdListProjectedSystems.Text = "List Projected Systems"
        '
        'cmdDetailsForSelected
        '
        Me.cmdDetailsForSelected.Enabled = False
        Me.cmdDetailsForSelected.Location = New System.Drawing.Point(12, 280)
        Me.cmdDetailsForSelected.Name = "cmdDetailsForSelected"
        Me.cmdDetailsForSelected.Size = New System.Drawing.Size(184, 23)
        Me.cmdDetailsForSelected.TabIndex = 29
        Me.cmdDetailsForSelected.Text = "Details for Selected System..."
        Me.cmdDetailsForSelected.UseVisualStyleBackColor = True
        '
        'frmLocateProjectedSystem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(435, 315)
        Me.Controls.Add(Me.cmdDetailsForSelected)
        Me.Controls.Add(Me.cmdListProjectedSystems)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstResults)
        Me.Controls.Add(Me.lblSrcY)
        Me.Controls.Add(Me.lblSrcX)
        Me.Controls.Add(Me.txtSrcY)
        Me.Controls.Add(Me.txtSrcX)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLocateProjectedSystem"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Locate a Projected System..."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSrcY As System.Windows.Forms.Label
    Friend WithEvents lblSrcX As System.Windows.Forms.Label
    Friend WithEvents txtSrcY As System.Windows.Forms.TextBox
    Friend WithEvents txtSrcX As System.Windows.Forms.TextBox
    Friend WithEvents lstResults As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdListProjectedSystems As System.Windows.Forms.Button
    Friend WithEvents cmdDetailsForSelected As System.Windows.Forms.Button
End Class
