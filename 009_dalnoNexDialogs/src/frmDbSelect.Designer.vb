<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDbSelect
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDbSelect))
        Me.tlpBottom = New System.Windows.Forms.TableLayoutPanel()
        Me.lblServerType = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblDbName = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.txtDbName = New System.Windows.Forms.TextBox()
        Me.cboDataProvider = New System.Windows.Forms.ComboBox()
        Me.lvDb = New System.Windows.Forms.ListView()
        Me.imgLst = New System.Windows.Forms.ImageList(Me.components)
        Me.tlpTop = New System.Windows.Forms.TableLayoutPanel()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.cboServer = New System.Windows.Forms.ComboBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnNetHood = New System.Windows.Forms.Button()
        Me.tplMiddle = New System.Windows.Forms.TableLayoutPanel()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.chkWinAuthentication = New System.Windows.Forms.CheckBox()
        Me.tlpBottom.SuspendLayout()
        Me.tlpTop.SuspendLayout()
        Me.tplMiddle.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpBottom
        '
        Me.tlpBottom.ColumnCount = 3
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 91.0!))
        Me.tlpBottom.Controls.Add(Me.lblServerType, 0, 1)
        Me.tlpBottom.Controls.Add(Me.btnCancel, 2, 1)
        Me.tlpBottom.Controls.Add(Me.lblDbName, 0, 0)
        Me.tlpBottom.Controls.Add(Me.btnOK, 2, 0)
        Me.tlpBottom.Controls.Add(Me.txtDbName, 1, 0)
        Me.tlpBottom.Controls.Add(Me.cboDataProvider, 1, 1)
        Me.tlpBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tlpBottom.Location = New System.Drawing.Point(2, 363)
        Me.tlpBottom.Name = "tlpBottom"
        Me.tlpBottom.RowCount = 2
        Me.tlpBottom.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpBottom.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpBottom.Size = New System.Drawing.Size(608, 61)
        Me.tlpBottom.TabIndex = 16
        '
        'lblServerType
        '
        Me.lblServerType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblServerType.Location = New System.Drawing.Point(3, 33)
        Me.lblServerType.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblServerType.Name = "lblServerType"
        Me.lblServerType.Size = New System.Drawing.Size(114, 19)
        Me.lblServerType.TabIndex = 15
        Me.lblServerType.Text = "Data provider:"
        Me.lblServerType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnCancel.Location = New System.Drawing.Point(520, 33)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(85, 25)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblDbName
        '
        Me.lblDbName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDbName.Location = New System.Drawing.Point(3, 3)
        Me.lblDbName.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblDbName.Name = "lblDbName"
        Me.lblDbName.Size = New System.Drawing.Size(114, 19)
        Me.lblDbName.TabIndex = 16
        Me.lblDbName.Text = "Database:"
        Me.lblDbName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnOK
        '
        Me.btnOK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnOK.Location = New System.Drawing.Point(520, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(85, 24)
        Me.btnOK.TabIndex = 10
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'txtDbName
        '
        Me.txtDbName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDbName.Location = New System.Drawing.Point(123, 3)
        Me.txtDbName.Name = "txtDbName"
        Me.txtDbName.Size = New System.Drawing.Size(391, 20)
        Me.txtDbName.TabIndex = 8
        '
        'cboDataProvider
        '
        Me.cboDataProvider.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDataProvider.FormattingEnabled = True
        Me.cboDataProvider.Location = New System.Drawing.Point(123, 33)
        Me.cboDataProvider.Name = "cboDataProvider"
        Me.cboDataProvider.Size = New System.Drawing.Size(391, 21)
        Me.cboDataProvider.Sorted = True
        Me.cboDataProvider.TabIndex = 9
        '
        'lvDb
        '
        Me.lvDb.BackColor = System.Drawing.SystemColors.Window
        Me.lvDb.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvDb.FullRowSelect = True
        Me.lvDb.HideSelection = False
        Me.lvDb.Location = New System.Drawing.Point(2, 57)
        Me.lvDb.MultiSelect = False
        Me.lvDb.Name = "lvDb"
        Me.lvDb.ShowGroups = False
        Me.lvDb.Size = New System.Drawing.Size(608, 306)
        Me.lvDb.SmallImageList = Me.imgLst
        Me.lvDb.TabIndex = 7
        Me.lvDb.UseCompatibleStateImageBehavior = False
        Me.lvDb.View = System.Windows.Forms.View.Details
        '
        'imgLst
        '
        Me.imgLst.ImageStream = CType(resources.GetObject("imgLst.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgLst.TransparentColor = System.Drawing.Color.Magenta
        Me.imgLst.Images.SetKeyName(0, "NETHOOD.BMP")
        Me.imgLst.Images.SetKeyName(1, "database.bmp")
        Me.imgLst.Images.SetKeyName(2, "SortDown.bmp")
        Me.imgLst.Images.SetKeyName(3, "SortUp.bmp")
        '
        'tlpTop
        '
        Me.tlpTop.ColumnCount = 4
        Me.tlpTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tlpTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.tlpTop.Controls.Add(Me.lblServer, 0, 0)
        Me.tlpTop.Controls.Add(Me.cboServer, 1, 0)
        Me.tlpTop.Controls.Add(Me.btnRefresh, 2, 0)
        Me.tlpTop.Controls.Add(Me.btnNetHood, 3, 0)
        Me.tlpTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpTop.Location = New System.Drawing.Point(2, 2)
        Me.tlpTop.Name = "tlpTop"
        Me.tlpTop.RowCount = 1
        Me.tlpTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTop.Size = New System.Drawing.Size(608, 27)
        Me.tlpTop.TabIndex = 18
        '
        'lblServer
        '
        Me.lblServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblServer.Location = New System.Drawing.Point(3, 3)
        Me.lblServer.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(114, 19)
        Me.lblServer.TabIndex = 5
        Me.lblServer.Text = "Server\Instance:"
        Me.lblServer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboServer
        '
        Me.cboServer.FormattingEnabled = True
        Me.cboServer.Location = New System.Drawing.Point(123, 3)
        Me.cboServer.Name = "cboServer"
        Me.cboServer.Size = New System.Drawing.Size(426, 21)
        Me.cboServer.Sorted = True
        Me.cboServer.TabIndex = 1
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.Location = New System.Drawing.Point(555, 1)
        Me.btnRefresh.Margin = New System.Windows.Forms.Padding(1)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(26, 24)
        Me.btnRefresh.TabIndex = 2
        Me.btnRefresh.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'btnNetHood
        '
        Me.btnNetHood.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNetHood.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnNetHood.Image = My.Resources.Resources.NETHOOD
        Me.btnNetHood.Location = New System.Drawing.Point(585, 3)
        Me.btnNetHood.Name = "btnNetHood"
        Me.btnNetHood.Size = New System.Drawing.Size(20, 21)
        Me.btnNetHood.TabIndex = 3
        Me.btnNetHood.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnNetHood.UseVisualStyleBackColor = True
        '
        'tplMiddle
        '
        Me.tplMiddle.ColumnCount = 5
        Me.tplMiddle.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
        Me.tplMiddle.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 72.0!))
        Me.tplMiddle.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tplMiddle.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 72.0!))
        Me.tplMiddle.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tplMiddle.Controls.Add(Me.txtPassword, 4, 0)
        Me.tplMiddle.Controls.Add(Me.txtUserName, 2, 0)
        Me.tplMiddle.Controls.Add(Me.lblUserName, 1, 0)
        Me.tplMiddle.Controls.Add(Me.lblPassword, 3, 0)
        Me.tplMiddle.Controls.Add(Me.chkWinAuthentication, 0, 0)
        Me.tplMiddle.Dock = System.Windows.Forms.DockStyle.Top
        Me.tplMiddle.Location = New System.Drawing.Point(2, 29)
        Me.tplMiddle.Name = "tplMiddle"
        Me.tplMiddle.RowCount = 1
        Me.tplMiddle.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tplMiddle.Size = New System.Drawing.Size(608, 28)
        Me.tplMiddle.TabIndex = 17
        '
        'txtPassword
        '
        Me.txtPassword.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtPassword.Location = New System.Drawing.Point(469, 3)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(136, 20)
        Me.txtPassword.TabIndex = 6
        '
        'txtUserName
        '
        Me.txtUserName.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtUserName.Location = New System.Drawing.Point(255, 3)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(136, 20)
        Me.txtUserName.TabIndex = 5
        '
        'lblUserName
        '
        Me.lblUserName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUserName.Location = New System.Drawing.Point(183, 3)
        Me.lblUserName.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(66, 19)
        Me.lblUserName.TabIndex = 8
        Me.lblUserName.Text = "Username:"
        Me.lblUserName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPassword
        '
        Me.lblPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPassword.Location = New System.Drawing.Point(397, 3)
        Me.lblPassword.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(66, 19)
        Me.lblPassword.TabIndex = 9
        Me.lblPassword.Text = "Password:"
        Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkWinAuthentication
        '
        Me.chkWinAuthentication.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkWinAuthentication.Checked = True
        Me.chkWinAuthentication.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWinAuthentication.Location = New System.Drawing.Point(3, 5)
        Me.chkWinAuthentication.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.chkWinAuthentication.Name = "chkWinAuthentication"
        Me.chkWinAuthentication.Size = New System.Drawing.Size(174, 17)
        Me.chkWinAuthentication.TabIndex = 4
        Me.chkWinAuthentication.Text = "Use &Windows authentication "
        Me.chkWinAuthentication.UseVisualStyleBackColor = True
        '
        'frmDbSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(612, 426)
        Me.Controls.Add(Me.lvDb)
        Me.Controls.Add(Me.tplMiddle)
        Me.Controls.Add(Me.tlpBottom)
        Me.Controls.Add(Me.tlpTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDbSelect"
        Me.Padding = New System.Windows.Forms.Padding(2)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select a Database"
        Me.tlpBottom.ResumeLayout(False)
        Me.tlpBottom.PerformLayout()
        Me.tlpTop.ResumeLayout(False)
        Me.tplMiddle.ResumeLayout(False)
        Me.tplMiddle.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpBottom As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblServerType As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblDbName As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents txtDbName As System.Windows.Forms.TextBox
    Friend WithEvents cboDataProvider As System.Windows.Forms.ComboBox
    Friend WithEvents lvDb As System.Windows.Forms.ListView
    Friend WithEvents tlpTop As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents cboServer As System.Windows.Forms.ComboBox
    Friend WithEvents tplMiddle As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents imgLst As System.Windows.Forms.ImageList
    Friend WithEvents chkWinAuthentication As System.Windows.Forms.CheckBox

    Private Sub cboDataProvider_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDataProvider.ParentChanged

    End Sub

    Friend WithEvents btnNetHood As System.Windows.Forms.Button
    Friend WithEvents btnRefresh As System.Windows.Forms.Button

End Class
