Partial Class Form1
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
		Me.frmDBSelection = New System.Windows.Forms.GroupBox
		Me.LabelDB = New System.Windows.Forms.Label
		Me.LabelUserName = New System.Windows.Forms.Label
		Me.LabelServerName = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label3 = New System.Windows.Forms.Label
		Me.lbl_Existing_server = New System.Windows.Forms.Label
		Me.btnRunOnActiveDB = New System.Windows.Forms.Button
		Me.grpInputAccess = New System.Windows.Forms.GroupBox
		Me.lblAccessDBPath = New System.Windows.Forms.Label
		Me.lblAccessDBMig = New System.Windows.Forms.RichTextBox
		Me.btnBrowseAccessDB = New System.Windows.Forms.Button
		Me.grpBakFiles = New System.Windows.Forms.GroupBox
		Me.grpRestorePurge = New System.Windows.Forms.GroupBox
		Me.rdPurge = New System.Windows.Forms.RadioButton
		Me.rdRestore = New System.Windows.Forms.RadioButton
		Me.lblBackPath = New System.Windows.Forms.RichTextBox
		Me.Backup_fileList = New System.Windows.Forms.ComboBox
		Me.lbl_Bak_File = New System.Windows.Forms.Label
		Me.rdoRestoreDB = New System.Windows.Forms.RadioButton
		Me.rdoChangeDB = New System.Windows.Forms.RadioButton
		Me.rdoBackUpDB = New System.Windows.Forms.RadioButton
		Me.frmDBDetails = New System.Windows.Forms.GroupBox
		Me.LabelPort = New System.Windows.Forms.Label
		Me.txtPortNo = New System.Windows.Forms.TextBox
		Me.grpExecuteSQL = New System.Windows.Forms.GroupBox
		Me.txtExecuteSQL = New System.Windows.Forms.TextBox
		Me.grpRunSQLscript = New System.Windows.Forms.GroupBox
		Me.rdoPasteSQL = New System.Windows.Forms.RadioButton
		Me.rdoBrowseSQL = New System.Windows.Forms.RadioButton
		Me.grpBrowseSQL = New System.Windows.Forms.GroupBox
		Me.txtSQLscript = New System.Windows.Forms.TextBox
		Me.cmdBrowse = New System.Windows.Forms.Button
		Me.Label1 = New System.Windows.Forms.Label
		Me.txtPastedSQL = New System.Windows.Forms.TextBox
		Me.chkRunSQLscript = New System.Windows.Forms.CheckBox
		Me.cmdClose = New System.Windows.Forms.Button
		Me.btnAction = New System.Windows.Forms.Button
		Me.rdoSqlAuth = New System.Windows.Forms.RadioButton
		Me.rdoWinAuth = New System.Windows.Forms.RadioButton
		Me.chkLocal = New System.Windows.Forms.CheckBox
		Me.cmbServer = New System.Windows.Forms.ComboBox
		Me.txtUserName = New System.Windows.Forms.TextBox
		Me.txtPassword = New System.Windows.Forms.TextBox
		Me._lblDatabase_0 = New System.Windows.Forms.Label
		Me._lblServer_0 = New System.Windows.Forms.Label
		Me._lblUserName_0 = New System.Windows.Forms.Label
		Me.lblPassword = New System.Windows.Forms.Label
		Me.cmdConnect = New System.Windows.Forms.Button
		Me.RestoreDBname = New System.Windows.Forms.TextBox
		Me.cmbDatabase = New System.Windows.Forms.ComboBox
		Me.frmAttachDB = New System.Windows.Forms.GroupBox
		Me.btnAttachClose = New System.Windows.Forms.Button
		Me.BtAttachDB = New System.Windows.Forms.Button
		Me.lbDbPath = New System.Windows.Forms.Label
		Me.BtBrowseLDFfile = New System.Windows.Forms.Button
		Me.BtBrowseMDFfile = New System.Windows.Forms.Button
		Me.ChkLDFInclude = New System.Windows.Forms.CheckBox
		Me.txtDbName = New System.Windows.Forms.TextBox
		Me.txtLdfFilePath = New System.Windows.Forms.TextBox
		Me.txtMdfFilePath = New System.Windows.Forms.TextBox
		Me.lbDBName = New System.Windows.Forms.Label
		Me.LbAttachLDF = New System.Windows.Forms.Label
		Me.LbAttachMDF = New System.Windows.Forms.Label
		Me.rdMigrateAccess = New System.Windows.Forms.RadioButton
		Me.lblmigrationProgress = New System.Windows.Forms.Label
		Me.lblClientInstalln = New System.Windows.Forms.Label
		Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
		Me.rdDeleteDB = New System.Windows.Forms.RadioButton
		Me.rdoExecuteSQL = New System.Windows.Forms.RadioButton
		Me.Label4 = New System.Windows.Forms.Label
		Me.rdAttachDB = New System.Windows.Forms.RadioButton
		Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
		Me.lblPleaseWait = New System.Windows.Forms.Label
		Me.rdoSecure = New System.Windows.Forms.RadioButton
		Me.SecureDB = New System.Windows.Forms.GroupBox
		Me.Secure_Database = New System.Windows.Forms.Button
		Me.rdoDecrypt = New System.Windows.Forms.RadioButton
		Me.rdoEncrypt = New System.Windows.Forms.RadioButton
		Me.frmDBSelection.SuspendLayout()
		Me.grpInputAccess.SuspendLayout()
		Me.grpBakFiles.SuspendLayout()
		Me.grpRestorePurge.SuspendLayout()
		Me.frmDBDetails.SuspendLayout()
		Me.grpExecuteSQL.SuspendLayout()
		Me.grpRunSQLscript.SuspendLayout()
		Me.grpBrowseSQL.SuspendLayout()
		Me.frmAttachDB.SuspendLayout()
		Me.SecureDB.SuspendLayout()
		Me.SuspendLayout()
		'
		'frmDBSelection
		'
		Me.frmDBSelection.BackColor = System.Drawing.Color.Transparent
		Me.frmDBSelection.Controls.Add(Me.LabelDB)
		Me.frmDBSelection.Controls.Add(Me.LabelUserName)
		Me.frmDBSelection.Controls.Add(Me.LabelServerName)
		Me.frmDBSelection.Controls.Add(Me.Label2)
		Me.frmDBSelection.Controls.Add(Me.Label3)
		Me.frmDBSelection.Controls.Add(Me.lbl_Existing_server)
		Me.frmDBSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.frmDBSelection.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frmDBSelection.Location = New System.Drawing.Point(12, 70)
		Me.frmDBSelection.Name = "frmDBSelection"
		Me.frmDBSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frmDBSelection.Size = New System.Drawing.Size(695, 80)
		Me.frmDBSelection.TabIndex = 15
		Me.frmDBSelection.TabStop = False
		Me.frmDBSelection.Text = "Active Database Details"
		'
		'LabelDB
		'
		Me.LabelDB.AutoSize = True
		Me.LabelDB.Location = New System.Drawing.Point(101, 55)
		Me.LabelDB.Name = "LabelDB"
		Me.LabelDB.Size = New System.Drawing.Size(0, 14)
		Me.LabelDB.TabIndex = 27
		'
		'LabelUserName
		'
		Me.LabelUserName.AutoSize = True
		Me.LabelUserName.Location = New System.Drawing.Point(101, 37)
		Me.LabelUserName.Name = "LabelUserName"
		Me.LabelUserName.Size = New System.Drawing.Size(0, 14)
		Me.LabelUserName.TabIndex = 26
		'
		'LabelServerName
		'
		Me.LabelServerName.AutoSize = True
		Me.LabelServerName.Location = New System.Drawing.Point(101, 19)
		Me.LabelServerName.Name = "LabelServerName"
		Me.LabelServerName.Size = New System.Drawing.Size(0, 14)
		Me.LabelServerName.TabIndex = 25
		'
		'Label2
		'
		Me.Label2.BackColor = System.Drawing.Color.Transparent
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(9, 55)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(92, 16)
		Me.Label2.TabIndex = 23
		Me.Label2.Text = "Database  Name:"
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.Color.Transparent
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(8, 37)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(92, 16)
		Me.Label3.TabIndex = 24
		Me.Label3.Text = "Login ID :"
		'
		'lbl_Existing_server
		'
		Me.lbl_Existing_server.BackColor = System.Drawing.Color.Transparent
		Me.lbl_Existing_server.Cursor = System.Windows.Forms.Cursors.Default
		Me.lbl_Existing_server.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lbl_Existing_server.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lbl_Existing_server.Location = New System.Drawing.Point(8, 19)
		Me.lbl_Existing_server.Name = "lbl_Existing_server"
		Me.lbl_Existing_server.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lbl_Existing_server.Size = New System.Drawing.Size(92, 16)
		Me.lbl_Existing_server.TabIndex = 22
		Me.lbl_Existing_server.Text = "Server  Name :"
		'
		'btnRunOnActiveDB
		'
		Me.btnRunOnActiveDB.Location = New System.Drawing.Point(414, 240)
		Me.btnRunOnActiveDB.Name = "btnRunOnActiveDB"
		Me.btnRunOnActiveDB.Size = New System.Drawing.Size(237, 35)
		Me.btnRunOnActiveDB.TabIndex = 28
		Me.btnRunOnActiveDB.Text = "Run Scripts on Active DB"
		Me.btnRunOnActiveDB.UseVisualStyleBackColor = True
		Me.btnRunOnActiveDB.Visible = False
		'
		'grpInputAccess
		'
		Me.grpInputAccess.BackColor = System.Drawing.Color.Transparent
		Me.grpInputAccess.Controls.Add(Me.lblAccessDBPath)
		Me.grpInputAccess.Controls.Add(Me.lblAccessDBMig)
		Me.grpInputAccess.Controls.Add(Me.btnBrowseAccessDB)
		Me.grpInputAccess.Location = New System.Drawing.Point(12, 68)
		Me.grpInputAccess.Name = "grpInputAccess"
		Me.grpInputAccess.Size = New System.Drawing.Size(650, 79)
		Me.grpInputAccess.TabIndex = 27
		Me.grpInputAccess.TabStop = False
		Me.grpInputAccess.Text = "Select Access Database Path"
		Me.grpInputAccess.Visible = False
		'
		'lblAccessDBPath
		'
		Me.lblAccessDBPath.Location = New System.Drawing.Point(16, 25)
		Me.lblAccessDBPath.Name = "lblAccessDBPath"
		Me.lblAccessDBPath.Size = New System.Drawing.Size(493, 20)
		Me.lblAccessDBPath.TabIndex = 26
		Me.lblAccessDBPath.Text = "C:\Compass\Database"
		'
		'lblAccessDBMig
		'
		Me.lblAccessDBMig.BackColor = System.Drawing.Color.PaleTurquoise
		Me.lblAccessDBMig.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.lblAccessDBMig.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.lblAccessDBMig.Location = New System.Drawing.Point(15, 45)
		Me.lblAccessDBMig.Name = "lblAccessDBMig"
		Me.lblAccessDBMig.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
		Me.lblAccessDBMig.Size = New System.Drawing.Size(618, 30)
		Me.lblAccessDBMig.TabIndex = 28
		Me.lblAccessDBMig.Text = "Text"
		'
		'btnBrowseAccessDB
		'
		Me.btnBrowseAccessDB.Location = New System.Drawing.Point(525, 22)
		Me.btnBrowseAccessDB.Name = "btnBrowseAccessDB"
		Me.btnBrowseAccessDB.Size = New System.Drawing.Size(90, 24)
		Me.btnBrowseAccessDB.TabIndex = 25
		Me.btnBrowseAccessDB.Text = "Browse"
		Me.btnBrowseAccessDB.UseVisualStyleBackColor = True
		'
		'grpBakFiles
		'
		Me.grpBakFiles.BackColor = System.Drawing.Color.Transparent
		Me.grpBakFiles.Controls.Add(Me.grpRestorePurge)
		Me.grpBakFiles.Controls.Add(Me.lblBackPath)
		Me.grpBakFiles.Controls.Add(Me.Backup_fileList)
		Me.grpBakFiles.Controls.Add(Me.lbl_Bak_File)
		Me.grpBakFiles.Location = New System.Drawing.Point(12, 70)
		Me.grpBakFiles.Name = "grpBakFiles"
		Me.grpBakFiles.Size = New System.Drawing.Size(650, 80)
		Me.grpBakFiles.TabIndex = 27
		Me.grpBakFiles.TabStop = False
		Me.grpBakFiles.Text = "Backed up files"
		Me.grpBakFiles.Visible = False
		'
		'grpRestorePurge
		'
		Me.grpRestorePurge.Controls.Add(Me.rdPurge)
		Me.grpRestorePurge.Controls.Add(Me.rdRestore)
		Me.grpRestorePurge.Location = New System.Drawing.Point(369, 11)
		Me.grpRestorePurge.Name = "grpRestorePurge"
		Me.grpRestorePurge.Size = New System.Drawing.Size(270, 42)
		Me.grpRestorePurge.TabIndex = 27
		Me.grpRestorePurge.TabStop = False
		'
		'rdPurge
		'
		Me.rdPurge.AutoSize = True
		Me.rdPurge.Location = New System.Drawing.Point(156, 12)
		Me.rdPurge.Name = "rdPurge"
		Me.rdPurge.Size = New System.Drawing.Size(102, 18)
		Me.rdPurge.TabIndex = 1
		Me.rdPurge.Text = "Purge Database"
		Me.rdPurge.UseVisualStyleBackColor = True
		'
		'rdRestore
		'
		Me.rdRestore.AutoSize = True
		Me.rdRestore.Checked = True
		Me.rdRestore.Location = New System.Drawing.Point(6, 12)
		Me.rdRestore.Name = "rdRestore"
		Me.rdRestore.Size = New System.Drawing.Size(112, 18)
		Me.rdRestore.TabIndex = 0
		Me.rdRestore.TabStop = True
		Me.rdRestore.Text = "Restore Database"
		Me.rdRestore.UseVisualStyleBackColor = True
		'
		'lblBackPath
		'
		Me.lblBackPath.BackColor = System.Drawing.Color.PaleTurquoise
		Me.lblBackPath.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.lblBackPath.Enabled = False
		Me.lblBackPath.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.lblBackPath.Location = New System.Drawing.Point(16, 46)
		Me.lblBackPath.Name = "lblBackPath"
		Me.lblBackPath.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
		Me.lblBackPath.Size = New System.Drawing.Size(449, 27)
		Me.lblBackPath.TabIndex = 26
		Me.lblBackPath.Text = "Text"
		Me.lblBackPath.Visible = False
		'
		'Backup_fileList
		'
		Me.Backup_fileList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.Backup_fileList.FormattingEnabled = True
		Me.Backup_fileList.Location = New System.Drawing.Point(97, 19)
		Me.Backup_fileList.Name = "Backup_fileList"
		Me.Backup_fileList.Size = New System.Drawing.Size(202, 22)
		Me.Backup_fileList.TabIndex = 24
		Me.Backup_fileList.Visible = False
		'
		'lbl_Bak_File
		'
		Me.lbl_Bak_File.AutoSize = True
		Me.lbl_Bak_File.Location = New System.Drawing.Point(16, 22)
		Me.lbl_Bak_File.Name = "lbl_Bak_File"
		Me.lbl_Bak_File.Size = New System.Drawing.Size(75, 14)
		Me.lbl_Bak_File.TabIndex = 25
		Me.lbl_Bak_File.Text = "Select Bak file"
		Me.lbl_Bak_File.Visible = False
		'
		'rdoRestoreDB
		'
		Me.rdoRestoreDB.BackColor = System.Drawing.Color.Transparent
		Me.rdoRestoreDB.Cursor = System.Windows.Forms.Cursors.Default
		Me.rdoRestoreDB.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.rdoRestoreDB.ForeColor = System.Drawing.SystemColors.ControlText
		Me.rdoRestoreDB.Location = New System.Drawing.Point(242, 9)
		Me.rdoRestoreDB.Name = "rdoRestoreDB"
		Me.rdoRestoreDB.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.rdoRestoreDB.Size = New System.Drawing.Size(146, 21)
		Me.rdoRestoreDB.TabIndex = 17
		Me.rdoRestoreDB.Text = "Restore/Purge Database"
		Me.rdoRestoreDB.UseVisualStyleBackColor = False
		'
		'rdoChangeDB
		'
		Me.rdoChangeDB.BackColor = System.Drawing.Color.Transparent
		Me.rdoChangeDB.Checked = True
		Me.rdoChangeDB.Cursor = System.Windows.Forms.Cursors.Default
		Me.rdoChangeDB.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.rdoChangeDB.ForeColor = System.Drawing.SystemColors.ControlText
		Me.rdoChangeDB.Location = New System.Drawing.Point(13, 9)
		Me.rdoChangeDB.Name = "rdoChangeDB"
		Me.rdoChangeDB.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.rdoChangeDB.Size = New System.Drawing.Size(114, 21)
		Me.rdoChangeDB.TabIndex = 16
		Me.rdoChangeDB.TabStop = True
		Me.rdoChangeDB.Text = "Change Database"
		Me.rdoChangeDB.UseVisualStyleBackColor = False
		'
		'rdoBackUpDB
		'
		Me.rdoBackUpDB.BackColor = System.Drawing.Color.Transparent
		Me.rdoBackUpDB.Cursor = System.Windows.Forms.Cursors.Default
		Me.rdoBackUpDB.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.rdoBackUpDB.ForeColor = System.Drawing.SystemColors.ControlText
		Me.rdoBackUpDB.Location = New System.Drawing.Point(127, 9)
		Me.rdoBackUpDB.Name = "rdoBackUpDB"
		Me.rdoBackUpDB.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.rdoBackUpDB.Size = New System.Drawing.Size(118, 21)
		Me.rdoBackUpDB.TabIndex = 11
		Me.rdoBackUpDB.Text = "Backup Database"
		Me.rdoBackUpDB.UseVisualStyleBackColor = False
		'
		'frmDBDetails
		'
		Me.frmDBDetails.BackColor = System.Drawing.Color.Transparent
		Me.frmDBDetails.Controls.Add(Me.btnRunOnActiveDB)
		Me.frmDBDetails.Controls.Add(Me.LabelPort)
		Me.frmDBDetails.Controls.Add(Me.txtPortNo)
		Me.frmDBDetails.Controls.Add(Me.grpExecuteSQL)
		Me.frmDBDetails.Controls.Add(Me.grpRunSQLscript)
		Me.frmDBDetails.Controls.Add(Me.chkRunSQLscript)
		Me.frmDBDetails.Controls.Add(Me.cmdClose)
		Me.frmDBDetails.Controls.Add(Me.btnAction)
		Me.frmDBDetails.Controls.Add(Me.rdoSqlAuth)
		Me.frmDBDetails.Controls.Add(Me.rdoWinAuth)
		Me.frmDBDetails.Controls.Add(Me.chkLocal)
		Me.frmDBDetails.Controls.Add(Me.cmbServer)
		Me.frmDBDetails.Controls.Add(Me.txtUserName)
		Me.frmDBDetails.Controls.Add(Me.txtPassword)
		Me.frmDBDetails.Controls.Add(Me._lblDatabase_0)
		Me.frmDBDetails.Controls.Add(Me._lblServer_0)
		Me.frmDBDetails.Controls.Add(Me._lblUserName_0)
		Me.frmDBDetails.Controls.Add(Me.lblPassword)
		Me.frmDBDetails.Controls.Add(Me.cmdConnect)
		Me.frmDBDetails.Controls.Add(Me.RestoreDBname)
		Me.frmDBDetails.Controls.Add(Me.cmbDatabase)
		Me.frmDBDetails.Controls.Add(Me.frmAttachDB)
		Me.frmDBDetails.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.frmDBDetails.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frmDBDetails.Location = New System.Drawing.Point(12, 153)
		Me.frmDBDetails.Name = "frmDBDetails"
		Me.frmDBDetails.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frmDBDetails.Size = New System.Drawing.Size(695, 328)
		Me.frmDBDetails.TabIndex = 0
		Me.frmDBDetails.TabStop = False
		'
		'LabelPort
		'
		Me.LabelPort.AutoSize = True
		Me.LabelPort.Location = New System.Drawing.Point(349, 27)
		Me.LabelPort.Name = "LabelPort"
		Me.LabelPort.Size = New System.Drawing.Size(45, 14)
		Me.LabelPort.TabIndex = 38
		Me.LabelPort.Text = "Port No."
		'
		'txtPortNo
		'
		Me.txtPortNo.Location = New System.Drawing.Point(398, 24)
		Me.txtPortNo.Name = "txtPortNo"
		Me.txtPortNo.Size = New System.Drawing.Size(65, 20)
		Me.txtPortNo.TabIndex = 37
		'
		'grpExecuteSQL
		'
		Me.grpExecuteSQL.Controls.Add(Me.txtExecuteSQL)
		Me.grpExecuteSQL.Location = New System.Drawing.Point(385, 96)
		Me.grpExecuteSQL.Name = "grpExecuteSQL"
		Me.grpExecuteSQL.Size = New System.Drawing.Size(290, 139)
		Me.grpExecuteSQL.TabIndex = 34
		Me.grpExecuteSQL.TabStop = False
		Me.grpExecuteSQL.Text = "Paste the SQL scripts in the box below"
		Me.grpExecuteSQL.Visible = False
		'
		'txtExecuteSQL
		'
		Me.txtExecuteSQL.Location = New System.Drawing.Point(6, 19)
		Me.txtExecuteSQL.Multiline = True
		Me.txtExecuteSQL.Name = "txtExecuteSQL"
		Me.txtExecuteSQL.Size = New System.Drawing.Size(280, 114)
		Me.txtExecuteSQL.TabIndex = 3
		'
		'grpRunSQLscript
		'
		Me.grpRunSQLscript.Controls.Add(Me.rdoPasteSQL)
		Me.grpRunSQLscript.Controls.Add(Me.rdoBrowseSQL)
		Me.grpRunSQLscript.Controls.Add(Me.grpBrowseSQL)
		Me.grpRunSQLscript.Controls.Add(Me.txtPastedSQL)
		Me.grpRunSQLscript.Location = New System.Drawing.Point(386, 112)
		Me.grpRunSQLscript.Name = "grpRunSQLscript"
		Me.grpRunSQLscript.Size = New System.Drawing.Size(290, 120)
		Me.grpRunSQLscript.TabIndex = 33
		Me.grpRunSQLscript.TabStop = False
		Me.grpRunSQLscript.Visible = False
		'
		'rdoPasteSQL
		'
		Me.rdoPasteSQL.AutoSize = True
		Me.rdoPasteSQL.Location = New System.Drawing.Point(10, 28)
		Me.rdoPasteSQL.Name = "rdoPasteSQL"
		Me.rdoPasteSQL.Size = New System.Drawing.Size(141, 18)
		Me.rdoPasteSQL.TabIndex = 32
		Me.rdoPasteSQL.Text = "Paste a SQL Script here"
		Me.rdoPasteSQL.UseVisualStyleBackColor = True
		'
		'rdoBrowseSQL
		'
		Me.rdoBrowseSQL.AutoSize = True
		Me.rdoBrowseSQL.Checked = True
		Me.rdoBrowseSQL.Location = New System.Drawing.Point(10, 10)
		Me.rdoBrowseSQL.Name = "rdoBrowseSQL"
		Me.rdoBrowseSQL.Size = New System.Drawing.Size(186, 18)
		Me.rdoBrowseSQL.TabIndex = 31
		Me.rdoBrowseSQL.TabStop = True
		Me.rdoBrowseSQL.Text = "Browse to SQL Script file(s) path"
		Me.rdoBrowseSQL.UseVisualStyleBackColor = True
		'
		'grpBrowseSQL
		'
		Me.grpBrowseSQL.Controls.Add(Me.txtSQLscript)
		Me.grpBrowseSQL.Controls.Add(Me.cmdBrowse)
		Me.grpBrowseSQL.Controls.Add(Me.Label1)
		Me.grpBrowseSQL.Location = New System.Drawing.Point(9, 42)
		Me.grpBrowseSQL.Name = "grpBrowseSQL"
		Me.grpBrowseSQL.Size = New System.Drawing.Size(270, 72)
		Me.grpBrowseSQL.TabIndex = 28
		Me.grpBrowseSQL.TabStop = False
		'
		'txtSQLscript
		'
		Me.txtSQLscript.Location = New System.Drawing.Point(7, 43)
		Me.txtSQLscript.Name = "txtSQLscript"
		Me.txtSQLscript.Size = New System.Drawing.Size(181, 20)
		Me.txtSQLscript.TabIndex = 2
		'
		'cmdBrowse
		'
		Me.cmdBrowse.Location = New System.Drawing.Point(194, 40)
		Me.cmdBrowse.Name = "cmdBrowse"
		Me.cmdBrowse.Size = New System.Drawing.Size(66, 24)
		Me.cmdBrowse.TabIndex = 1
		Me.cmdBrowse.Text = "Browse"
		Me.cmdBrowse.UseVisualStyleBackColor = True
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(6, 10)
		Me.Label1.MaximumSize = New System.Drawing.Size(263, 0)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(261, 28)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Browse to the folder with SQL Script files to run and click Change Database butto" & _
			"n"
		'
		'txtPastedSQL
		'
		Me.txtPastedSQL.Location = New System.Drawing.Point(13, 53)
		Me.txtPastedSQL.Multiline = True
		Me.txtPastedSQL.Name = "txtPastedSQL"
		Me.txtPastedSQL.Size = New System.Drawing.Size(261, 56)
		Me.txtPastedSQL.TabIndex = 3
		Me.txtPastedSQL.Visible = False
		'
		'chkRunSQLscript
		'
		Me.chkRunSQLscript.AutoSize = True
		Me.chkRunSQLscript.Location = New System.Drawing.Point(387, 102)
		Me.chkRunSQLscript.Name = "chkRunSQLscript"
		Me.chkRunSQLscript.Size = New System.Drawing.Size(178, 18)
		Me.chkRunSQLscript.TabIndex = 29
		Me.chkRunSQLscript.Text = "Run SQL Script(s) on Database"
		Me.chkRunSQLscript.UseVisualStyleBackColor = True
		Me.chkRunSQLscript.Visible = False
		'
		'cmdClose
		'
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Location = New System.Drawing.Point(257, 238)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(141, 25)
		Me.cmdClose.TabIndex = 10
		Me.cmdClose.Text = "&Close"
		Me.cmdClose.UseVisualStyleBackColor = True
		'
		'btnAction
		'
		Me.btnAction.Location = New System.Drawing.Point(101, 238)
		Me.btnAction.Name = "btnAction"
		Me.btnAction.Size = New System.Drawing.Size(145, 25)
		Me.btnAction.TabIndex = 21
		Me.btnAction.Text = "Change Database"
		Me.btnAction.UseVisualStyleBackColor = True
		'
		'rdoSqlAuth
		'
		Me.rdoSqlAuth.BackColor = System.Drawing.Color.Transparent
		Me.rdoSqlAuth.Checked = True
		Me.rdoSqlAuth.Cursor = System.Windows.Forms.Cursors.Default
		Me.rdoSqlAuth.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.rdoSqlAuth.ForeColor = System.Drawing.SystemColors.ControlText
		Me.rdoSqlAuth.Location = New System.Drawing.Point(67, 70)
		Me.rdoSqlAuth.Name = "rdoSqlAuth"
		Me.rdoSqlAuth.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.rdoSqlAuth.Size = New System.Drawing.Size(400, 17)
		Me.rdoSqlAuth.TabIndex = 4
		Me.rdoSqlAuth.TabStop = True
		Me.rdoSqlAuth.Text = "SQL Server authentication using a login ID and password entered by the user"
		Me.rdoSqlAuth.UseVisualStyleBackColor = False
		'
		'rdoWinAuth
		'
		Me.rdoWinAuth.BackColor = System.Drawing.Color.Transparent
		Me.rdoWinAuth.Cursor = System.Windows.Forms.Cursors.Default
		Me.rdoWinAuth.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.rdoWinAuth.ForeColor = System.Drawing.SystemColors.ControlText
		Me.rdoWinAuth.Location = New System.Drawing.Point(66, 47)
		Me.rdoWinAuth.Name = "rdoWinAuth"
		Me.rdoWinAuth.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.rdoWinAuth.Size = New System.Drawing.Size(338, 17)
		Me.rdoWinAuth.TabIndex = 3
		Me.rdoWinAuth.Text = "Windows NT authentication using the network login ID"
		Me.rdoWinAuth.UseVisualStyleBackColor = False
		'
		'chkLocal
		'
		Me.chkLocal.BackColor = System.Drawing.Color.Transparent
		Me.chkLocal.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkLocal.Checked = True
		Me.chkLocal.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkLocal.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkLocal.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkLocal.Location = New System.Drawing.Point(472, 23)
		Me.chkLocal.Name = "chkLocal"
		Me.chkLocal.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkLocal.Size = New System.Drawing.Size(167, 25)
		Me.chkLocal.TabIndex = 1
		Me.chkLocal.Text = "List Only Local SQL Servers"
		Me.chkLocal.UseVisualStyleBackColor = False
		'
		'cmbServer
		'
		Me.cmbServer.BackColor = System.Drawing.SystemColors.Window
		Me.cmbServer.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmbServer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbServer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmbServer.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cmbServer.Location = New System.Drawing.Point(97, 21)
		Me.cmbServer.Name = "cmbServer"
		Me.cmbServer.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmbServer.Size = New System.Drawing.Size(236, 22)
		Me.cmbServer.TabIndex = 2
		'
		'txtUserName
		'
		Me.txtUserName.AcceptsReturn = True
		Me.txtUserName.BackColor = System.Drawing.SystemColors.Window
		Me.txtUserName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtUserName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtUserName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtUserName.Location = New System.Drawing.Point(101, 102)
		Me.txtUserName.MaxLength = 256
		Me.txtUserName.Name = "txtUserName"
		Me.txtUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtUserName.Size = New System.Drawing.Size(236, 20)
		Me.txtUserName.TabIndex = 5
		'
		'txtPassword
		'
		Me.txtPassword.AcceptsReturn = True
		Me.txtPassword.BackColor = System.Drawing.SystemColors.Window
		Me.txtPassword.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtPassword.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtPassword.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtPassword.ImeMode = System.Windows.Forms.ImeMode.Disable
		Me.txtPassword.Location = New System.Drawing.Point(101, 134)
		Me.txtPassword.MaxLength = 256
		Me.txtPassword.Name = "txtPassword"
		Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.txtPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtPassword.Size = New System.Drawing.Size(236, 20)
		Me.txtPassword.TabIndex = 6
		'
		'_lblDatabase_0
		'
		Me._lblDatabase_0.BackColor = System.Drawing.Color.Transparent
		Me._lblDatabase_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblDatabase_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._lblDatabase_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me._lblDatabase_0.Location = New System.Drawing.Point(13, 206)
		Me._lblDatabase_0.Name = "_lblDatabase_0"
		Me._lblDatabase_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblDatabase_0.Size = New System.Drawing.Size(57, 20)
		Me._lblDatabase_0.TabIndex = 18
		Me._lblDatabase_0.Text = "Database"
		'
		'_lblServer_0
		'
		Me._lblServer_0.BackColor = System.Drawing.Color.Transparent
		Me._lblServer_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblServer_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._lblServer_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me._lblServer_0.Location = New System.Drawing.Point(12, 24)
		Me._lblServer_0.Name = "_lblServer_0"
		Me._lblServer_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblServer_0.Size = New System.Drawing.Size(73, 13)
		Me._lblServer_0.TabIndex = 14
		Me._lblServer_0.Text = "Server Name"
		'
		'_lblUserName_0
		'
		Me._lblUserName_0.BackColor = System.Drawing.Color.Transparent
		Me._lblUserName_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblUserName_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._lblUserName_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me._lblUserName_0.Location = New System.Drawing.Point(13, 102)
		Me._lblUserName_0.Name = "_lblUserName_0"
		Me._lblUserName_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblUserName_0.Size = New System.Drawing.Size(73, 13)
		Me._lblUserName_0.TabIndex = 13
		Me._lblUserName_0.Text = "Login ID"
		'
		'lblPassword
		'
		Me.lblPassword.BackColor = System.Drawing.Color.Transparent
		Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPassword.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPassword.Location = New System.Drawing.Point(13, 134)
		Me.lblPassword.Name = "lblPassword"
		Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPassword.Size = New System.Drawing.Size(73, 13)
		Me.lblPassword.TabIndex = 12
		Me.lblPassword.Text = "Password"
		'
		'cmdConnect
		'
		Me.cmdConnect.BackColor = System.Drawing.SystemColors.Control
		Me.cmdConnect.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdConnect.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdConnect.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdConnect.Location = New System.Drawing.Point(101, 166)
		Me.cmdConnect.Name = "cmdConnect"
		Me.cmdConnect.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdConnect.Size = New System.Drawing.Size(236, 27)
		Me.cmdConnect.TabIndex = 7
		Me.cmdConnect.Text = "Fetch Databases from Server"
		Me.cmdConnect.UseVisualStyleBackColor = True
		'
		'RestoreDBname
		'
		Me.RestoreDBname.Location = New System.Drawing.Point(101, 207)
		Me.RestoreDBname.MaxLength = 100
		Me.RestoreDBname.Name = "RestoreDBname"
		Me.RestoreDBname.Size = New System.Drawing.Size(236, 20)
		Me.RestoreDBname.TabIndex = 23
		Me.RestoreDBname.Visible = False
		'
		'cmbDatabase
		'
		Me.cmbDatabase.BackColor = System.Drawing.SystemColors.Window
		Me.cmbDatabase.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmbDatabase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbDatabase.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmbDatabase.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cmbDatabase.Location = New System.Drawing.Point(101, 206)
		Me.cmbDatabase.Name = "cmbDatabase"
		Me.cmbDatabase.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmbDatabase.Size = New System.Drawing.Size(236, 22)
		Me.cmbDatabase.TabIndex = 8
		'
		'frmAttachDB
		'
		Me.frmAttachDB.Controls.Add(Me.btnAttachClose)
		Me.frmAttachDB.Controls.Add(Me.BtAttachDB)
		Me.frmAttachDB.Controls.Add(Me.lbDbPath)
		Me.frmAttachDB.Controls.Add(Me.BtBrowseLDFfile)
		Me.frmAttachDB.Controls.Add(Me.BtBrowseMDFfile)
		Me.frmAttachDB.Controls.Add(Me.ChkLDFInclude)
		Me.frmAttachDB.Controls.Add(Me.txtDbName)
		Me.frmAttachDB.Controls.Add(Me.txtLdfFilePath)
		Me.frmAttachDB.Controls.Add(Me.txtMdfFilePath)
		Me.frmAttachDB.Controls.Add(Me.lbDBName)
		Me.frmAttachDB.Controls.Add(Me.LbAttachLDF)
		Me.frmAttachDB.Controls.Add(Me.LbAttachMDF)
		Me.frmAttachDB.Location = New System.Drawing.Point(14, 166)
		Me.frmAttachDB.Name = "frmAttachDB"
		Me.frmAttachDB.Size = New System.Drawing.Size(672, 149)
		Me.frmAttachDB.TabIndex = 39
		Me.frmAttachDB.TabStop = False
		Me.frmAttachDB.Text = "Attach Database"
		'
		'btnAttachClose
		'
		Me.btnAttachClose.Location = New System.Drawing.Point(409, 115)
		Me.btnAttachClose.Name = "btnAttachClose"
		Me.btnAttachClose.Size = New System.Drawing.Size(146, 28)
		Me.btnAttachClose.TabIndex = 11
		Me.btnAttachClose.Text = "Close"
		Me.btnAttachClose.UseVisualStyleBackColor = True
		'
		'BtAttachDB
		'
		Me.BtAttachDB.Location = New System.Drawing.Point(161, 115)
		Me.BtAttachDB.Name = "BtAttachDB"
		Me.BtAttachDB.Size = New System.Drawing.Size(146, 28)
		Me.BtAttachDB.TabIndex = 10
		Me.BtAttachDB.Text = "Attach Database"
		Me.BtAttachDB.UseVisualStyleBackColor = True
		'
		'lbDbPath
		'
		Me.lbDbPath.AutoSize = True
		Me.lbDbPath.ForeColor = System.Drawing.Color.Blue
		Me.lbDbPath.Location = New System.Drawing.Point(57, 18)
		Me.lbDbPath.Name = "lbDbPath"
		Me.lbDbPath.Size = New System.Drawing.Size(39, 14)
		Me.lbDbPath.TabIndex = 9
		Me.lbDbPath.Text = "Label8"
		'
		'BtBrowseLDFfile
		'
		Me.BtBrowseLDFfile.Location = New System.Drawing.Point(570, 61)
		Me.BtBrowseLDFfile.Name = "BtBrowseLDFfile"
		Me.BtBrowseLDFfile.Size = New System.Drawing.Size(75, 23)
		Me.BtBrowseLDFfile.TabIndex = 8
		Me.BtBrowseLDFfile.Text = "Browse"
		Me.BtBrowseLDFfile.UseVisualStyleBackColor = True
		'
		'BtBrowseMDFfile
		'
		Me.BtBrowseMDFfile.Location = New System.Drawing.Point(570, 34)
		Me.BtBrowseMDFfile.Name = "BtBrowseMDFfile"
		Me.BtBrowseMDFfile.Size = New System.Drawing.Size(75, 23)
		Me.BtBrowseMDFfile.TabIndex = 7
		Me.BtBrowseMDFfile.Text = "Browse"
		Me.BtBrowseMDFfile.UseVisualStyleBackColor = True
		'
		'ChkLDFInclude
		'
		Me.ChkLDFInclude.AutoSize = True
		Me.ChkLDFInclude.Location = New System.Drawing.Point(326, 90)
		Me.ChkLDFInclude.Name = "ChkLDFInclude"
		Me.ChkLDFInclude.Size = New System.Drawing.Size(196, 18)
		Me.ChkLDFInclude.TabIndex = 6
		Me.ChkLDFInclude.Text = "Use LDF file to attach the Database"
		Me.ChkLDFInclude.UseVisualStyleBackColor = True
		'
		'txtDbName
		'
		Me.txtDbName.Location = New System.Drawing.Point(161, 88)
		Me.txtDbName.Name = "txtDbName"
		Me.txtDbName.Size = New System.Drawing.Size(147, 20)
		Me.txtDbName.TabIndex = 5
		'
		'txtLdfFilePath
		'
		Me.txtLdfFilePath.Location = New System.Drawing.Point(161, 60)
		Me.txtLdfFilePath.Name = "txtLdfFilePath"
		Me.txtLdfFilePath.Size = New System.Drawing.Size(390, 20)
		Me.txtLdfFilePath.TabIndex = 4
		'
		'txtMdfFilePath
		'
		Me.txtMdfFilePath.Location = New System.Drawing.Point(161, 35)
		Me.txtMdfFilePath.Name = "txtMdfFilePath"
		Me.txtMdfFilePath.Size = New System.Drawing.Size(390, 20)
		Me.txtMdfFilePath.TabIndex = 3
		'
		'lbDBName
		'
		Me.lbDBName.AutoSize = True
		Me.lbDBName.Location = New System.Drawing.Point(31, 91)
		Me.lbDBName.Name = "lbDBName"
		Me.lbDBName.Size = New System.Drawing.Size(109, 14)
		Me.lbDBName.TabIndex = 2
		Me.lbDBName.Text = "New Database Name"
		'
		'LbAttachLDF
		'
		Me.LbAttachLDF.AutoSize = True
		Me.LbAttachLDF.Location = New System.Drawing.Point(31, 61)
		Me.LbAttachLDF.Name = "LbAttachLDF"
		Me.LbAttachLDF.Size = New System.Drawing.Size(123, 14)
		Me.LbAttachLDF.TabIndex = 1
		Me.LbAttachLDF.Text = "LDF File To Be Attached"
		'
		'LbAttachMDF
		'
		Me.LbAttachMDF.AutoSize = True
		Me.LbAttachMDF.Location = New System.Drawing.Point(30, 37)
		Me.LbAttachMDF.Name = "LbAttachMDF"
		Me.LbAttachMDF.Size = New System.Drawing.Size(125, 14)
		Me.LbAttachMDF.TabIndex = 0
		Me.LbAttachMDF.Text = "MDF File To Be Attached"
		'
		'rdMigrateAccess
		'
		Me.rdMigrateAccess.AutoSize = True
		Me.rdMigrateAccess.BackColor = System.Drawing.Color.Transparent
		Me.rdMigrateAccess.Location = New System.Drawing.Point(13, 30)
		Me.rdMigrateAccess.Name = "rdMigrateAccess"
		Me.rdMigrateAccess.Size = New System.Drawing.Size(118, 18)
		Me.rdMigrateAccess.TabIndex = 18
		Me.rdMigrateAccess.Text = "Migrate Access DB"
		Me.rdMigrateAccess.UseVisualStyleBackColor = False
		'
		'lblmigrationProgress
		'
		Me.lblmigrationProgress.AutoSize = True
		Me.lblmigrationProgress.BackColor = System.Drawing.Color.Transparent
		Me.lblmigrationProgress.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
		Me.lblmigrationProgress.ForeColor = System.Drawing.Color.Blue
		Me.lblmigrationProgress.Location = New System.Drawing.Point(142, 484)
		Me.lblmigrationProgress.Name = "lblmigrationProgress"
		Me.lblmigrationProgress.Size = New System.Drawing.Size(435, 15)
		Me.lblmigrationProgress.TabIndex = 19
		Me.lblmigrationProgress.Text = "Database Migration from Access to SQL Server is in Progress.Please wait..."
		Me.lblmigrationProgress.Visible = False
		'
		'lblClientInstalln
		'
		Me.lblClientInstalln.AutoSize = True
		Me.lblClientInstalln.BackColor = System.Drawing.Color.Transparent
		Me.lblClientInstalln.ForeColor = System.Drawing.Color.Blue
		Me.lblClientInstalln.Location = New System.Drawing.Point(170, 51)
		Me.lblClientInstalln.Name = "lblClientInstalln"
		Me.lblClientInstalln.Size = New System.Drawing.Size(437, 14)
		Me.lblClientInstalln.TabIndex = 20
		Me.lblClientInstalln.Text = "Other than ""Change Database"", all other options are available on Server installa" & _
			"tions only."
		Me.lblClientInstalln.Visible = False
		'
		'ProgressBar1
		'
		Me.ProgressBar1.Location = New System.Drawing.Point(269, 502)
		Me.ProgressBar1.Name = "ProgressBar1"
		Me.ProgressBar1.Size = New System.Drawing.Size(199, 20)
		Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee
		Me.ProgressBar1.TabIndex = 28
		Me.ProgressBar1.Visible = False
		'
		'rdDeleteDB
		'
		Me.rdDeleteDB.AutoSize = True
		Me.rdDeleteDB.BackColor = System.Drawing.Color.Transparent
		Me.rdDeleteDB.Location = New System.Drawing.Point(387, 9)
		Me.rdDeleteDB.Name = "rdDeleteDB"
		Me.rdDeleteDB.Size = New System.Drawing.Size(104, 18)
		Me.rdDeleteDB.TabIndex = 21
		Me.rdDeleteDB.Text = "Delete Database"
		Me.rdDeleteDB.UseVisualStyleBackColor = False
		'
		'rdoExecuteSQL
		'
		Me.rdoExecuteSQL.AutoSize = True
		Me.rdoExecuteSQL.BackColor = System.Drawing.Color.Transparent
		Me.rdoExecuteSQL.Location = New System.Drawing.Point(596, 10)
		Me.rdoExecuteSQL.Name = "rdoExecuteSQL"
		Me.rdoExecuteSQL.Size = New System.Drawing.Size(125, 18)
		Me.rdoExecuteSQL.TabIndex = 29
		Me.rdoExecuteSQL.Text = "Execute SQL Scripts"
		Me.rdoExecuteSQL.UseVisualStyleBackColor = False
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.BackColor = System.Drawing.Color.Transparent
		Me.Label4.ForeColor = System.Drawing.Color.Blue
		Me.Label4.Location = New System.Drawing.Point(205, 52)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(498, 14)
		Me.Label4.TabIndex = 30
		Me.Label4.Text = "To run SQL scripts on any non-active DB, choose Server Name and Fetch the Databas" & _
			"es from Server"
		Me.Label4.Visible = False
		'
		'rdAttachDB
		'
		Me.rdAttachDB.AutoSize = True
		Me.rdAttachDB.BackColor = System.Drawing.Color.Transparent
		Me.rdAttachDB.Location = New System.Drawing.Point(488, 9)
		Me.rdAttachDB.Name = "rdAttachDB"
		Me.rdAttachDB.Size = New System.Drawing.Size(106, 18)
		Me.rdAttachDB.TabIndex = 31
		Me.rdAttachDB.Text = "Attach Database"
		Me.rdAttachDB.UseVisualStyleBackColor = False
		'
		'OpenFileDialog1
		'
		Me.OpenFileDialog1.FileName = "OpenFileDialog1"
		'
		'lblPleaseWait
		'
		Me.lblPleaseWait.AutoSize = True
		Me.lblPleaseWait.BackColor = System.Drawing.Color.Transparent
		Me.lblPleaseWait.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPleaseWait.ForeColor = System.Drawing.Color.Blue
		Me.lblPleaseWait.Location = New System.Drawing.Point(141, 494)
		Me.lblPleaseWait.Name = "lblPleaseWait"
		Me.lblPleaseWait.Size = New System.Drawing.Size(445, 24)
		Me.lblPleaseWait.TabIndex = 32
		Me.lblPleaseWait.Text = "Please wait while the database is updated..."
		Me.lblPleaseWait.Visible = False
		'
		'rdoSecure
		'
		Me.rdoSecure.BackColor = System.Drawing.Color.Transparent
		Me.rdoSecure.Cursor = System.Windows.Forms.Cursors.Default
		Me.rdoSecure.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.rdoSecure.ForeColor = System.Drawing.SystemColors.ControlText
		Me.rdoSecure.Location = New System.Drawing.Point(128, 29)
		Me.rdoSecure.Name = "rdoSecure"
		Me.rdoSecure.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.rdoSecure.Size = New System.Drawing.Size(114, 21)
		Me.rdoSecure.TabIndex = 33
		Me.rdoSecure.Text = "Secure Database"
		Me.rdoSecure.UseVisualStyleBackColor = False
		'
		'SecureDB
		'
		Me.SecureDB.BackColor = System.Drawing.Color.Transparent
		Me.SecureDB.Controls.Add(Me.Secure_Database)
		Me.SecureDB.Controls.Add(Me.rdoDecrypt)
		Me.SecureDB.Controls.Add(Me.rdoEncrypt)
		Me.SecureDB.Location = New System.Drawing.Point(12, 163)
		Me.SecureDB.Name = "SecureDB"
		Me.SecureDB.Size = New System.Drawing.Size(220, 50)
		Me.SecureDB.TabIndex = 34
		Me.SecureDB.TabStop = False
		'
		'Secure_Database
		'
		Me.Secure_Database.Location = New System.Drawing.Point(41, 15)
		Me.Secure_Database.Name = "Secure_Database"
		Me.Secure_Database.Size = New System.Drawing.Size(146, 28)
		Me.Secure_Database.TabIndex = 11
		Me.Secure_Database.Text = "Secure Database"
		Me.Secure_Database.UseVisualStyleBackColor = True
		'
		'rdoDecrypt
		'
		Me.rdoDecrypt.AutoSize = True
		Me.rdoDecrypt.Location = New System.Drawing.Point(156, 19)
		Me.rdoDecrypt.Name = "rdoDecrypt"
		Me.rdoDecrypt.Size = New System.Drawing.Size(63, 18)
		Me.rdoDecrypt.TabIndex = 1
		Me.rdoDecrypt.Text = "Decrypt"
		Me.rdoDecrypt.UseVisualStyleBackColor = True
		'
		'rdoEncrypt
		'
		Me.rdoEncrypt.AutoSize = True
		Me.rdoEncrypt.Checked = True
		Me.rdoEncrypt.Location = New System.Drawing.Point(14, 20)
		Me.rdoEncrypt.Name = "rdoEncrypt"
		Me.rdoEncrypt.Size = New System.Drawing.Size(62, 18)
		Me.rdoEncrypt.TabIndex = 0
		Me.rdoEncrypt.TabStop = True
		Me.rdoEncrypt.Text = "Encrypt"
		Me.rdoEncrypt.UseVisualStyleBackColor = True
		'
		'Form1
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.BackgroundImage = My.Resources.Resources.bg_1282X494
		Me.ClientSize = New System.Drawing.Size(726, 548)
		Me.Controls.Add(Me.SecureDB)
		Me.Controls.Add(Me.rdoSecure)
		Me.Controls.Add(Me.lblPleaseWait)
		Me.Controls.Add(Me.rdAttachDB)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.rdoExecuteSQL)
		Me.Controls.Add(Me.ProgressBar1)
		Me.Controls.Add(Me.rdDeleteDB)
		Me.Controls.Add(Me.lblClientInstalln)
		Me.Controls.Add(Me.lblmigrationProgress)
		Me.Controls.Add(Me.rdMigrateAccess)
		Me.Controls.Add(Me.frmDBDetails)
		Me.Controls.Add(Me.rdoRestoreDB)
		Me.Controls.Add(Me.rdoChangeDB)
		Me.Controls.Add(Me.rdoBackUpDB)
		Me.Controls.Add(Me.frmDBSelection)
		Me.Controls.Add(Me.grpInputAccess)
		Me.Controls.Add(Me.grpBakFiles)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 29)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "Form1"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = UTILITY_NAME
		Me.frmDBSelection.ResumeLayout(False)
		Me.frmDBSelection.PerformLayout()
		Me.grpInputAccess.ResumeLayout(False)
		Me.grpBakFiles.ResumeLayout(False)
		Me.grpBakFiles.PerformLayout()
		Me.grpRestorePurge.ResumeLayout(False)
		Me.grpRestorePurge.PerformLayout()
		Me.frmDBDetails.ResumeLayout(False)
		Me.frmDBDetails.PerformLayout()
		Me.grpExecuteSQL.ResumeLayout(False)
		Me.grpExecuteSQL.PerformLayout()
		Me.grpRunSQLscript.ResumeLayout(False)
		Me.grpRunSQLscript.PerformLayout()
		Me.grpBrowseSQL.ResumeLayout(False)
		Me.grpBrowseSQL.PerformLayout()
		Me.frmAttachDB.ResumeLayout(False)
		Me.frmAttachDB.PerformLayout()
		Me.SecureDB.ResumeLayout(False)
		Me.SecureDB.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class
