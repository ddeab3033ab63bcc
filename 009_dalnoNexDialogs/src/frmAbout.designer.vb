<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.txtProductTitle = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtNote = New System.Windows.Forms.Label
        Me.txtSelectServerSerialNumber = New System.Windows.Forms.Label
        Me.txtLicenseSerialNumber = New System.Windows.Forms.Label
        Me.lblLicenseSerialNumber = New System.Windows.Forms.Label
        Me.lblSelectServerSerialNumber = New System.Windows.Forms.Label
        Me.txtLicenseType = New System.Windows.Forms.Label
        Me.lblLicenseType = New System.Windows.Forms.Label
        Me.txtLicenseStatus = New System.Windows.Forms.Label
        Me.lblLicenseStatus = New System.Windows.Forms.Label
        Me.txtLicenseServerName = New System.Windows.Forms.Label
        Me.lblLicenseServerName = New System.Windows.Forms.Label
        Me.txtSiteID = New System.Windows.Forms.Label
        Me.lblSiteID = New System.Windows.Forms.Label
        Me.txtOrganization = New System.Windows.Forms.Label
        Me.txtUserName = New System.Windows.Forms.Label
        Me.txtProductDescription = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdLegalNotices = New System.Windows.Forms.Button
        Me.pnlCopyright = New System.Windows.Forms.Panel
        Me.rtbCopyrightNotice = New System.Windows.Forms.RichTextBox
        Me.txtCopyright = New System.Windows.Forms.Label
        Me.cmdEULA = New System.Windows.Forms.Button
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.pnlCopyright.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(7, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'txtProductTitle
        '
        Me.txtProductTitle.AutoSize = True
        Me.txtProductTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProductTitle.Location = New System.Drawing.Point(65, 7)
        Me.txtProductTitle.Name = "txtProductTitle"
        Me.txtProductTitle.Size = New System.Drawing.Size(90, 13)
        Me.txtProductTitle.TabIndex = 1
        Me.txtProductTitle.Text = "txtProductTitle"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtNote)
        Me.GroupBox1.Controls.Add(Me.txtSelectServerSerialNumber)
        Me.GroupBox1.Controls.Add(Me.txtLicenseSerialNumber)
        Me.GroupBox1.Controls.Add(Me.lblLicenseSerialNumber)
        Me.GroupBox1.Controls.Add(Me.lblSelectServerSerialNumber)
        Me.GroupBox1.Controls.Add(Me.txtLicenseType)
        Me.GroupBox1.Controls.Add(Me.lblLicenseType)
        Me.GroupBox1.Controls.Add(Me.txtLicenseStatus)
        Me.GroupBox1.Controls.Add(Me.lblLicenseStatus)
        Me.GroupBox1.Controls.Add(Me.txtLicenseServerName)
        Me.GroupBox1.Controls.Add(Me.lblLicenseServerName)
        Me.GroupBox1.Controls.Add(Me.txtSiteID)
        Me.GroupBox1.Controls.Add(Me.lblSiteID)
        Me.GroupBox1.Controls.Add(Me.txtOrganization)
        Me.GroupBox1.Controls.Add(Me.txtUserName)
        Me.GroupBox1.Location = New System.Drawing.Point(63, 83)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(635, 158)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "This product is licensed to:"
        '
        'txtNote
        '
        Me.txtNote.AutoSize = True
        Me.txtNote.Location = New System.Drawing.Point(5, 71)
        Me.txtNote.Name = "txtNote"
        Me.txtNote.Size = New System.Drawing.Size(41, 13)
        Me.txtNote.TabIndex = 14
        Me.txtNote.Text = "txtNote"
        '
        'txtSelectServerSerialNumber
        '
        Me.txtSelectServerSerialNumber.AutoSize = True
        Me.txtSelectServerSerialNumber.Location = New System.Drawing.Point(135, 88)
        Me.txtSelectServerSerialNumber.Name = "txtSelectServerSerialNumber"
        Me.txtSelectServerSerialNumber.Size = New System.Drawing.Size(142, 13)
        Me.txtSelectServerSerialNumber.TabIndex = 13
        Me.txtSelectServerSerialNumber.Text = "txtSelectServerSerialNumber"
        '
        'txtLicenseSerialNumber
        '
        Me.txtLicenseSerialNumber.AutoSize = True
        Me.txtLicenseSerialNumber.Location = New System.Drawing.Point(135, 139)
        Me.txtLicenseSerialNumber.Name = "txtLicenseSerialNumber"
        Me.txtLicenseSerialNumber.Size = New System.Drawing.Size(118, 13)
        Me.txtLicenseSerialNumber.TabIndex = 12
        Me.txtLicenseSerialNumber.Text = "txtLicenseSerialNumber"
        '
        'lblLicenseSerialNumber
        '
        Me.lblLicenseSerialNumber.AutoSize = True
        Me.lblLicenseSerialNumber.Location = New System.Drawing.Point(12, 139)
        Me.lblLicenseSerialNumber.Name = "lblLicenseSerialNumber"
        Me.lblLicenseSerialNumber.Size = New System.Drawing.Size(116, 13)
        Me.lblLicenseSerialNumber.TabIndex = 11
        Me.lblLicenseSerialNumber.Text = "License Serial Number:"
        '
        'lblSelectServerSerialNumber
        '
        Me.lblSelectServerSerialNumber.AutoSize = True
        Me.lblSelectServerSerialNumber.Location = New System.Drawing.Point(12, 88)
        Me.lblSelectServerSerialNumber.Name = "lblSelectServerSerialNumber"
        Me.lblSelectServerSerialNumber.Size = New System.Drawing.Size(114, 13)
        Me.lblSelectServerSerialNumber.TabIndex = 10
        Me.lblSelectServerSerialNumber.Text = "SELECT Server Serial:"
        '
        'txtLicenseType
        '
        Me.txtLicenseType.AutoSize = True
        Me.txtLicenseType.Location = New System.Drawing.Point(135, 122)
        Me.txtLicenseType.Name = "txtLicenseType"
        Me.txtLicenseType.Size = New System.Drawing.Size(79, 13)
        Me.txtLicenseType.TabIndex = 9
        Me.txtLicenseType.Text = "txtLicenseType"
        '
        'lblLicenseType
        '
        Me.lblLicenseType.AutoSize = True
        Me.lblLicenseType.Location = New System.Drawing.Point(12, 122)
        Me.lblLicenseType.Name = "lblLicenseType"
        Me.lblLicenseType.Size = New System.Drawing.Size(74, 13)
        Me.lblLicenseType.TabIndex = 8
        Me.lblLicenseType.Text = "License Type:"
        '
        'txtLicenseStatus
        '
        Me.txtLicenseStatus.AutoSize = True
        Me.txtLicenseStatus.Location = New System.Drawing.Point(135, 105)
        Me.txtLicenseStatus.Name = "txtLicenseStatus"
        Me.txtLicenseStatus.Size = New System.Drawing.Size(85, 13)
        Me.txtLicenseStatus.TabIndex = 7
        Me.txtLicenseStatus.Text = "txtLicenseStatus"
        '
        'lblLicenseStatus
        '
        Me.lblLicenseStatus.AutoSize = True
        Me.lblLicenseStatus.Location = New System.Drawing.Point(12, 105)
        Me.lblLicenseStatus.Name = "lblLicenseStatus"
        Me.lblLicenseStatus.Size = New System.Drawing.Size(80, 13)
        Me.lblLicenseStatus.TabIndex = 6
        Me.lblLicenseStatus.Text = "License Status:"
        '
        'txtLicenseServerName
        '
        Me.txtLicenseServerName.AutoSize = True
        Me.txtLicenseServerName.Location = New System.Drawing.Point(135, 71)
        Me.txtLicenseServerName.Name = "txtLicenseServerName"
        Me.txtLicenseServerName.Size = New System.Drawing.Size(114, 13)
        Me.txtLicenseServerName.TabIndex = 5
        Me.txtLicenseServerName.Text = "txtLicenseServerName"
        '
        'lblLicenseServerName
        '
        Me.lblLicenseServerName.AutoSize = True
        Me.lblLicenseServerName.Location = New System.Drawing.Point(12, 71)
        Me.lblLicenseServerName.Name = "lblLicenseServerName"
        Me.lblLicenseServerName.Size = New System.Drawing.Size(116, 13)
        Me.lblLicenseServerName.TabIndex = 4
        Me.lblLicenseServerName.Text = "SELECT Server Name:"
        '
        'txtSiteID
        '
        Me.txtSiteID.AutoSize = True
        Me.txtSiteID.Location = New System.Drawing.Point(135, 55)
        Me.txtSiteID.Name = "txtSiteID"
        Me.txtSiteID.Size = New System.Drawing.Size(47, 13)
        Me.txtSiteID.TabIndex = 3
        Me.txtSiteID.Text = "txtSiteID"
        '
        'lblSiteID
        '
        Me.lblSiteID.AutoSize = True
        Me.lblSiteID.Location = New System.Drawing.Point(12, 54)
        Me.lblSiteID.Name = "lblSiteID"
        Me.lblSiteID.Size = New System.Drawing.Size(42, 13)
        Me.lblSiteID.TabIndex = 2
        Me.lblSiteID.Text = "Site ID:"
        '
        'txtOrganization
        '
        Me.txtOrganization.AutoSize = True
        Me.txtOrganization.Location = New System.Drawing.Point(12, 37)
        Me.txtOrganization.Name = "txtOrganization"
        Me.txtOrganization.Size = New System.Drawing.Size(77, 13)
        Me.txtOrganization.TabIndex = 1
        Me.txtOrganization.Text = "txtOrganization"
        '
        'txtUserName
        '
        Me.txtUserName.AutoSize = True
        Me.txtUserName.Location = New System.Drawing.Point(12, 20)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(68, 13)
        Me.txtUserName.TabIndex = 0
        Me.txtUserName.Text = "txtUserName"
        '
        'txtProductDescription
        '
        Me.txtProductDescription.AutoSize = True
        Me.txtProductDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProductDescription.Location = New System.Drawing.Point(65, 25)
        Me.txtProductDescription.Name = "txtProductDescription"
        Me.txtProductDescription.Size = New System.Drawing.Size(108, 13)
        Me.txtProductDescription.TabIndex = 7
        Me.txtProductDescription.Text = "txtProductDescription"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(7, 412)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdLegalNotices
        '
        Me.cmdLegalNotices.AutoSize = True
        Me.cmdLegalNotices.Location = New System.Drawing.Point(84, 412)
        Me.cmdLegalNotices.Name = "cmdLegalNotices"
        Me.cmdLegalNotices.Size = New System.Drawing.Size(514, 23)
        Me.cmdLegalNotices.TabIndex = 9
        Me.cmdLegalNotices.Text = "&Legal and Patent Notices"
        Me.cmdLegalNotices.UseVisualStyleBackColor = True
        '
        'pnlCopyright
        '
        Me.pnlCopyright.Controls.Add(Me.rtbCopyrightNotice)
        Me.pnlCopyright.Controls.Add(Me.txtCopyright)
        Me.pnlCopyright.Location = New System.Drawing.Point(7, 247)
        Me.pnlCopyright.Name = "pnlCopyright"
        Me.pnlCopyright.Size = New System.Drawing.Size(691, 159)
        Me.pnlCopyright.TabIndex = 10
        '
        'rtbCopyrightNotice
        '
        Me.rtbCopyrightNotice.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbCopyrightNotice.Location = New System.Drawing.Point(4, 31)
        Me.rtbCopyrightNotice.Name = "rtbCopyrightNotice"
        Me.rtbCopyrightNotice.ReadOnly = True
        Me.rtbCopyrightNotice.Size = New System.Drawing.Size(684, 125)
        Me.rtbCopyrightNotice.TabIndex = 1
        Me.rtbCopyrightNotice.Text = ""
        '
        'txtCopyright
        '
        Me.txtCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCopyright.Location = New System.Drawing.Point(9, 4)
        Me.txtCopyright.Name = "txtCopyright"
        Me.txtCopyright.Size = New System.Drawing.Size(524, 23)
        Me.txtCopyright.TabIndex = 0
        Me.txtCopyright.Text = "txtCopyright"
        Me.txtCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdEULA
        '
        Me.cmdEULA.Location = New System.Drawing.Point(604, 412)
        Me.cmdEULA.Name = "cmdEULA"
        Me.cmdEULA.Size = New System.Drawing.Size(91, 23)
        Me.cmdEULA.TabIndex = 11
        Me.cmdEULA.Text = "EULA"
        Me.cmdEULA.UseVisualStyleBackColor = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(7, 60)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 12
        Me.PictureBox2.TabStop = False
        '
        'frmAbout
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(710, 441)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.cmdEULA)
        Me.Controls.Add(Me.pnlCopyright)
        Me.Controls.Add(Me.cmdLegalNotices)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtProductDescription)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtProductTitle)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.Text = "About "
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnlCopyright.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtProductTitle As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtOrganization As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.Label
    Friend WithEvents txtLicenseType As System.Windows.Forms.Label
    Friend WithEvents lblLicenseType As System.Windows.Forms.Label
    Friend WithEvents txtLicenseStatus As System.Windows.Forms.Label
    Friend WithEvents lblLicenseStatus As System.Windows.Forms.Label
    Friend WithEvents txtLicenseServerName As System.Windows.Forms.Label
    Friend WithEvents lblLicenseServerName As System.Windows.Forms.Label
    Friend WithEvents txtSiteID As System.Windows.Forms.Label
    Friend WithEvents lblSiteID As System.Windows.Forms.Label
    Friend WithEvents txtProductDescription As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdLegalNotices As System.Windows.Forms.Button
    Friend WithEvents pnlCopyright As System.Windows.Forms.Panel
    Friend WithEvents txtCopyright As System.Windows.Forms.Label
    Friend WithEvents rtbCopyrightNotice As System.Windows.Forms.RichTextBox
    Friend WithEvents cmdEULA As System.Windows.Forms.Button
    Friend WithEvents lblSelectServerSerialNumber As System.Windows.Forms.Label
    Friend WithEvents txtLicenseSerialNumber As System.Windows.Forms.Label
    Friend WithEvents lblLicenseSerialNumber As System.Windows.Forms.Label
    Friend WithEvents txtSelectServerSerialNumber As System.Windows.Forms.Label
    Friend WithEvents txtNote As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
End Class
