<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmgINTCoordConv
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
        Me.cmdConvert = New System.Windows.Forms.Button
        Me.txtSrcSystem = New System.Windows.Forms.TextBox
        Me.lblSrcSystem = New System.Windows.Forms.Label
        Me.lblDestSystem = New System.Windows.Forms.Label
        Me.txtDestSystem = New System.Windows.Forms.TextBox
        Me.lblDestX = New System.Windows.Forms.Label
        Me.txtSrcX = New System.Windows.Forms.TextBox
        Me.lblDestY = New System.Windows.Forms.Label
        Me.txtSrcY = New System.Windows.Forms.TextBox
        Me.lblSrcY = New System.Windows.Forms.Label
        Me.txtDestY = New System.Windows.Forms.TextBox
        Me.lblSrcX = New System.Windows.Forms.Label
        Me.txtDestX = New System.Windows.Forms.TextBox
        Me.cmdSrcSysSelect = New System.Windows.Forms.Button
        Me.cmdDestSysSelect = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmbDestUnits = New System.Windows.Forms.ComboBox
        Me.cmbSrcUnits = New System.Windows.Forms.ComboBox
        Me.lblSrcUnits = New System.Windows.Forms.Label
        Me.lblDestUnits = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdConvert
        '
        Me.cmdConvert.Location = New System.Drawing.Point(347, 134)
        Me.cmdConvert.Name = "cmdConvert"
        Me.cmdConvert.Size = New System.Drawing.Size(74, 23)
        Me.cmdConvert.TabIndex = 0
        Me.cmdConvert.Text = "Convert"
        Me.cmdConvert.UseVisualStyleBackColor = True
        '
        'txtSrcSystem
        '
        Me.txtSrcSystem.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtSrcSystem.Location = New System.Drawing.Point(20, 24)
        Me.txtSrcSystem.Name = "txtSrcSystem"
        Me.txtSrcSystem.ReadOnly = True
        Me.txtSrcSystem.Size = New System.Drawing.Size(147, 20)
        Me.txtSrcSystem.TabIndex = 1
        '
        'lblSrcSystem
        '
        Me.lblSrcSystem.AutoSize = True
        Me.lblSrcSystem.Location = New System.Drawing.Point(17, 6)
        Me.lblSrcSystem.Name = "lblSrcSystem"
        Me.lblSrcSystem.Size = New System.Drawing.Size(78, 13)
        Me.lblSrcSystem.TabIndex = 6
        Me.lblSrcSystem.Text = "Source System"
        '
        'lblDestSystem
        '
        Me.lblDestSystem.AutoSize = True
        Me.lblDestSystem.Location = New System.Drawing.Point(233, 6)
        Me.lblDestSystem.Name = "lblDestSystem"
        Me.lblDestSystem.Size = New System.Drawing.Size(97, 13)
        Me.lblDestSystem.TabIndex = 8
        Me.lblDestSystem.Text = "Destination System"
        '
        'txtDestSystem
        '
        Me.txtDestSystem.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtDestSystem.Location = New System.Drawing.Point(236, 24)
        Me.txtDestSystem.Name = "txtDestSystem"
        Me.txtDestSystem.ReadOnly = True
        Me.txtDestSystem.Size = New System.Drawing.Size(147, 20)
        Me.txtDestSystem.TabIndex = 7
        '
        'lblDestX
        '
        Me.lblDestX.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDestX.Location = New System.Drawing.Point(236, 81)
        Me.lblDestX.Name = "lblDestX"
        Me.lblDestX.Size = New System.Drawing.Size(80, 13)
        Me.lblDestX.TabIndex = 10
        Me.lblDestX.Text = "X"
        Me.lblDestX.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSrcX
        '
        Me.txtSrcX.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtSrcX.Location = New System.Drawing.Point(105, 78)
        Me.txtSrcX.Name = "txtSrcX"
        Me.txtSrcX.Size = New System.Drawing.Size(103, 20)
        Me.txtSrcX.TabIndex = 9
        '
        'lblDestY
        '
        Me.lblDestY.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDestY.Location = New System.Drawing.Point(236, 107)
        Me.lblDestY.Name = "lblDestY"
        Me.lblDestY.Size = New System.Drawing.Size(80, 13)
        Me.lblDestY.TabIndex = 14
        Me.lblDestY.Text = "Y"
        Me.lblDestY.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSrcY
        '
        Me.txtSrcY.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtSrcY.Location = New System.Drawing.Point(105, 104)
        Me.txtSrcY.Name = "txtSrcY"
        Me.txtSrcY.Size = New System.Drawing.Size(103, 20)
        Me.txtSrcY.TabIndex = 13
        '
        'lblSrcY
        '
        Me.lblSrcY.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSrcY.Location = New System.Drawing.Point(20, 107)
        Me.lblSrcY.Name = "lblSrcY"
        Me.lblSrcY.Size = New System.Drawing.Size(79, 13)
        Me.lblSrcY.TabIndex = 20
        Me.lblSrcY.Text = "Y"
        Me.lblSrcY.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDestY
        '
        Me.txtDestY.BackColor = System.Drawing.SystemColors.Window
        Me.txtDestY.Location = New System.Drawing.Point(322, 104)
        Me.txtDestY.Name = "txtDestY"
        Me.txtDestY.ReadOnly = True
        Me.txtDestY.Size = New System.Drawing.Size(99, 20)
        Me.txtDestY.TabIndex = 19
        '
        'lblSrcX
        '
        Me.lblSrcX.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSrcX.Location = New System.Drawing.Point(20, 81)
        Me.lblSrcX.Name = "lblSrcX"
        Me.lblSrcX.Size = New System.Drawing.Size(79, 13)
        Me.lblSrcX.TabIndex = 16
        Me.lblSrcX.Text = "X"
        Me.lblSrcX.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDestX
        '
        Me.txtDestX.BackColor = System.Drawing.SystemColors.Window
        Me.txtDestX.Location = New System.Drawing.Point(322, 78)
        Me.txtDestX.Name = "txtDestX"
        Me.txtDestX.ReadOnly = True
        Me.txtDestX.Size = New System.Drawing.Size(99, 20)
        Me.txtDestX.TabIndex = 15
        '
        'cmdSrcSysSelect
        '
        Me.cmdSrcSysSelect.Location = New System.Drawing.Point(173, 22)
        Me.cmdSrcSysSelect.Name = "cmdSrcSysSelect"
        Me.cmdSrcSysSelect.Size = New System.Drawing.Size(35, 23)
        Me.cmdSrcSysSelect.TabIndex = 21
        Me.cmdSrcSysSelect.Text = "..."
        Me.cmdSrcSysSelect.UseVisualStyleBackColor = True
        '
        'cmdDestSysSelect
        '
        Me.cmdDestSysSelect.Location = New System.Drawing.Point(390, 22)
        Me.cmdDestSysSelect.Name = "cmdDestSysSelect"
        Me.cmdDestSysSelect.Size = New System.Drawing.Size(31, 23)
        Me.cmdDestSysSelect.TabIndex = 22
        Me.cmdDestSysSelect.Text = "..."
        Me.cmdDestSysSelect.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(266, 134)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(74, 23)
        Me.cmdClose.TabIndex = 23
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmbDestUnits
        '
        Me.cmbDestUnits.FormattingEnabled = True
        Me.cmbDestUnits.Location = New System.Drawing.Point(322, 50)
        Me.cmbDestUnits.Name = "cmbDestUnits"
        Me.cmbDestUnits.Size = New System.Drawing.Size(99, 21)
        Me.cmbDestUnits.TabIndex = 24
        Me.cmbDestUnits.Visible = False
        '
        'cmbSrcUnits
        '
        Me.cmbSrcUnits.FormattingEnabled = True
        Me.cmbSrcUnits.Location = New System.Drawing.Point(105, 50)
        Me.cmbSrcUnits.Name = "cmbSrcUnits"
        Me.cmbSrcUnits.Size = New System.Drawing.Size(103, 21)
        Me.cmbSrcUnits.TabIndex = 25
        Me.cmbSrcUnits.Visible = False
        '
        'lblSrcUnits
        '
        Me.lblSrcUnits.AutoSize = True
        Me.lblSrcUnits.Location = New System.Drawing.Point(31, 54)
        Me.lblSrcUnits.Name = "lblSrcUnits"
        Me.lblSrcUnits.Size = New System.Drawing.Size(68, 13)
        Me.lblSrcUnits.TabIndex = 26
        Me.lblSrcUnits.Text = "Source Units"
        Me.lblSrcUnits.Visible = False
        '
        'lblDestUnits
        '
        Me.lblDestUnits.AutoSize = True
        Me.lblDestUnits.Location = New System.Drawing.Point(233, 54)
        Me.lblDestUnits.Name = "lblDestUnits"
        Me.lblDestUnits.Size = New System.Drawing.Size(87, 13)
        Me.lblDestUnits.TabIndex = 27
        Me.lblDestUnits.Text = "Destination Units"
        Me.lblDestUnits.Visible = False
        '
        'frmgINTCoordConv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(436, 166)
        Me.Controls.Add(Me.lblDestUnits)
        Me.Controls.Add(Me.lblSrcUnits)
        Me.Controls.Add(Me.cmbSrcUnits)
        Me.Controls.Add(Me.cmbDestUnits)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdDestSysSelect)
        Me.Controls.Add(Me.cmdSrcSysSelect)
        Me.Controls.Add(Me.lblSrcY)
        Me.Controls.Add(Me.txtDestY)
        Me.Controls.Add(Me.lblSrcX)
        Me.Controls.Add(Me.txtDestX)
        Me.Controls.Add(Me.lblDestY)
        Me.Controls.Add(Me.txtSrcY)
        Me.Controls.Add(Me.lblDestX)
        Me.Controls.Add(Me.txtSrcX)
        Me.Controls.Add(Me.lblDestSystem)
        Me.Controls.Add(Me.txtDestSystem)
        Me.Controls.Add(Me.lblSrcSystem)
        Me.Controls.Add(Me.txtSrcSystem)
        Me.Controls.Add(Me.cmdConvert)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmgINTCoordConv"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "belleLia Coordinate Conversion"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdConvert As System.Windows.Forms.Button
    Friend WithEvents txtSrcSystem As System.Windows.Forms.TextBox
    Friend WithEvents lblSrcSystem As System.Windows.Forms.Label
    Friend WithEvents lblDestSystem As System.Windows.Forms.Label
    Friend WithEvents txtDestSystem As System.Windows.Forms.TextBox
    Friend WithEvents lblDestX As System.Windows.Forms.Label
    Friend WithEvents txtSrcX As System.Windows.Forms.TextBox
    Friend WithEvents lblDestY As System.Windows.Forms.Label
    Friend WithEvents txtSrcY As System.Windows.Forms.TextBox
    Friend WithEvents lblSrcY As System.Windows.Forms.Label
    Friend WithEvents txtDestY As System.Windows.Forms.TextBox
    Friend WithEvents lblSrcX As System.Windows.Forms.Label
    Friend WithEvents txtDestX As System.Windows.Forms.TextBox
    Friend WithEvents cmdSrcSysSelect As System.Windows.Forms.Button
    Friend WithEvents cmdDestSysSelect As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmbDestUnits As System.Windows.Forms.ComboBox
    Friend WithEvents cmbSrcUnits As System.Windows.Forms.ComboBox
    Friend WithEvents lblSrcUnits As System.Windows.Forms.Label
    Friend WithEvents lblDestUnits As System.Windows.Forms.Label
End Class
