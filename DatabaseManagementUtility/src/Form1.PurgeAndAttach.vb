' Provides the form's handlers for deleting backup files, picking the Access database folder and a
' SQL script folder, switching between restore, purge, script-run and attach modes, and attaching
' an MDF (with optional LDF) as a new SQL Server database. Radio-button CheckedChanged handlers
' show, hide, enable or relabel controls so that btnAction and the visible panels match the chosen
' mode. The Disable/Enable helper pairs must be called in matching order, because each helper
' undoes what its partner sets. BtAttachDB_Click runs a fixed series of connection, login,
' privilege and input checks before it issues CREATE DATABASE ... FOR ATTACH. Every method writes
' "In" and "Out" entries to the application log.
Option Strict Off
Option Explicit On
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic.Compatibility
Imports ADODB
Imports System.Data.SqlClient
Imports System.Management
Imports System.IO
Imports System.Text.RegularExpressions
Partial Friend Class Form1
	Inherits System.Windows.Forms.Form
#Region "DB Migration from V3 to V4"
    ''' <summary>
    ''' Deletes the named .bak file under strInstallPath\Backup and removes it from Backup_fileList.
    ''' If the file is not there, nothing happens and no message is shown.
    ''' </summary>
    Private Sub PurgeDB(ByRef DBBackupFile As String)
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "PurgeDB In ")
        Try
            Dim backupFilePath As String = strInstallPath & "\Backup\" & DBBackupFile
            If File.Exists(backupFilePath) Then
                File.Delete(backupFilePath)
                Backup_fileList.Items.Remove(DBBackupFile)
                ' If backups remain, the first one is selected so that a selection always exists.
                ' When the list becomes empty, the database details frame and the backup group are
                ' disabled, because there is nothing left to restore or purge.
                If Backup_fileList.Items.Count > 0 Then
                    MessageBox.Show("Deleted the back up file " & DBBackupFile, UTILITY_NAME, MessageBoxButtons.OK)
                    Backup_fileList.SelectedIndex = 0
                Else
                    Dim backupFolderPath As String = strInstallPath & "\Backup"
                    MessageBox.Show("Deleted the back up file " & DBBackupFile & vbCr & "There are no backup files (*.bak) in " & backupFolderPath & vbCr & "To Restore/Purge a backup file, appropriate .bak file should be placed at" & backupFolderPath, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    frmDBDetails.Enabled = False
                    grpBakFiles.Enabled = False
                End If

            End If
        Catch ex As Exception
            ' The early Exit Sub means a failed delete logs the error but skips the "PurgeDB Out"
            ' entry.
            My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number & " " & Err.Description & "  " & ex.Message)
            MessageBox.Show(ex.Message, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "PurgeDB Out ")
    End Sub
    Private Sub btnBrowseAccessDB_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnBrowseAccessDB.Click
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "btnBrowseAccessDB_Click In ")
        Dim folderDialog As FolderBrowserDialog
        folderDialog = New FolderBrowserDialog()
        folderDialog.ShowNewFolderButton = False
        folderDialog.Description = "Select the folder that contains Download.mdb , history.mdb, E20001.mdb and System.mda"
        ' AndAlso means validateInputAccessDBPath runs only after the dialog returns OK. The
        ' folder is accepted only when that call returns 1.
        If folderDialog.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso objClsCommon.validateInputAccessDBPath(folderDialog.SelectedPath) = 1 Then
            If objClsCommon.IsNetworkPath(folderDialog.SelectedPath) Then
                MessageBox.Show("Please do not select network paths or mapped drives ", UTILITY_NAME, MessageBoxButtons.OK)
            Else
                ' The UNC prefix check and the drive-type check below reject network locations
                ' that IsNetworkPath may not catch. For example, "\\host\share" is caught here,
                ' and a mapped drive letter is caught by DriveInfo.
                If folderDialog.SelectedPath.StartsWith("\\") Then
                    MessageBox.Show("Please do not select network paths or mapped drives ", UTILITY_NAME, MessageBoxButtons.OK)
                    ' The jump lands past the "Out" log entry, so this path logs only "In".
                    GoTo Line1
                End If
                Dim root As String = System.IO.Directory.GetDirectoryRoot(folderDialog.SelectedPath)
                Dim DInfo As New DriveInfo(root)
                If DInfo.DriveType = System.IO.DriveType.Network Then
                    MessageBox.Show("Please do not select network paths or mapped drives ", UTILITY_NAME, MessageBoxButtons.OK)
                Else
                    'Only Removable & Local Drives
                    lblAccessDBPath.Text = folderDialog.SelectedPath
                    ' The chosen folder is stored in three places: the label, strAccessDBPath and
                    ' frmlogin.accessPath. Code that reads any of them sees the same value.
                    strAccessDBPath = folderDialog.SelectedPath
                    frmlogin.accessPath = folderDialog.SelectedPath
                End If
            End If
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "btnBrowseAccessDB_Click Out ")
Line1:
    End Sub

    ''' <summary>
    ''' Locks the mode selectors and input frames and shows the progress label and bar. Hiding the
    ''' ControlBox stops the user from closing the form while the long operation runs.
    ''' EnableControlsForMigration reverses each of these settings.
    ''' </summary>
    Private Sub DisableControlsForMigration()
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "DisableControlsForMigration In ")
        rdoChangeDB.Enabled = False
        rdoRestoreDB.Enabled = False
        rdAttachDB.Enabled = False
        rdoBackUpDB.Enabled = False
        frmDBDetails.Enabled = False
        grpInputAccess.Enabled = False
        rdDeleteDB.Enabled = False
        rdoExecuteSQL.Enabled = False
        lblmigrationProgress.Show()
        ProgressBar1.Show()
        Me.ControlBox = False
        Cursor = Cursors.WaitCursor
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "DisableControlsForMigration Out ")
    End Sub

    Private Sub EnableControlsForMigration()
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "EnableControlsForMigration In ")
        rdoChangeDB.Enabled = True
        rdoRestoreDB.Enabled = True
        rdAttachDB.Enabled = True
        rdoBackUpDB.Enabled = True
        frmDBDetails.Enabled = True
        grpInputAccess.Enabled = True
        rdDeleteDB.Enabled = True
        rdoExecuteSQL.Enabled = True
        Me.ControlBox = True
        lblmigrationProgress.Hide()
        ProgressBar1.Hide()
        ' Clearing RestoreDBname means the next restore starts with an empty name instead of the
        ' previous one.
        RestoreDBname.Clear()
        Cursor = System.Windows.Forms.Cursors.Default
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "EnableControlsForMigration Out ")
    End Sub
    Private Sub RestoreDBname_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles RestoreDBname.KeyPress
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "RestoreDBname_KeyPress In ")
        ' Setting Handled drops the typed character before it reaches the text box, so path
        ' separators, wildcards, quotes, commas, angle brackets and parentheses cannot be typed
        ' into the restore name.
        If eventArgs.KeyChar = "/" Or eventArgs.KeyChar = "\" Or eventArgs.KeyChar = "*" Or eventArgs.KeyChar = "?" Or eventArgs.KeyChar = "'" Or eventArgs.KeyChar = ":" Or eventArgs.KeyChar = "|" Or eventArgs.KeyChar = "," Or eventArgs.KeyChar = "<" Or eventArgs.KeyChar = ">" Or eventArgs.KeyChar = "(" Or eventArgs.KeyChar = ")" Then
            eventArgs.Handled = True
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "RestoreDBname_KeyPress Out ")
    End Sub
    Private Sub rdRestore_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rdRestore.CheckedChanged
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "rdRestore_CheckedChanged In ")
        ' Acts only while restore mode is selected. Restore needs server details, so the SQL
        ' Server controls are enabled, and the first server is preselected and checked through
        ' existservercheck.
        If rdoRestoreDB.Checked = True Then
            If rdRestore.Checked = True Then
                btnAction.Text = rdRestore.Text
                EnableSQLServerControls(True)
                ' chkLocal stays disabled even though EnableSQLServerControls(True) has just
                ' enabled it.
                chkLocal.Enabled = False
                grpExecuteSQL.Visible = False
                If cmbServer.Items.Count > 0 Then
                    cmbServer.SelectedIndex = 0
                    existservercheck()
                End If
            ElseIf rdPurge.Checked = True Then
                btnAction.Text = rdPurge.Text
            End If
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "rdRestore_CheckedChanged Out ")
    End Sub
    Private Sub rdPurge_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rdPurge.CheckedChanged
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "rdPurge_CheckedChanged In ")
        If rdoRestoreDB.Checked = True Then
            If rdRestore.Checked = True Then
                btnAction.Text = rdRestore.Text
            ElseIf rdPurge.Checked = True Then
                btnAction.Text = rdPurge.Text
                ' Purge only deletes a backup file (see PurgeDB), so the server, login and
                ' database-name controls are disabled.
                EnableSQLServerControls(False)
            End If
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "rdPurge_CheckedChanged Out ")
    End Sub
    Private Sub EnableSQLServerControls(ByVal blnEnable As Boolean)
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "EnableSQLServerControls In ")
        chkLocal.Enabled = blnEnable
        cmbServer.Enabled = blnEnable
        _lblServer_0.Enabled = blnEnable
        txtUserName.Enabled = blnEnable
        txtPassword.Enabled = blnEnable
        lblPassword.Enabled = blnEnable
        _lblUserName_0.Enabled = blnEnable
        rdoWinAuth.Enabled = blnEnable
        rdoSqlAuth.Enabled = blnEnable
        RestoreDBname.Enabled = blnEnable
        _lblDatabase_0.Enabled = blnEnable
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "EnableSQLServerControls Out ")
    End Sub
    ''' <summary>
    ''' Shared, and within this class it hides VB's own IsNumeric. The anchored pattern needs one or
    ''' more digits and nothing else: "123" gives True, while "" and "12a" give False.
    ''' </summary>
    Shared Function IsNumeric(ByVal strToCheck As String) As Boolean
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "IsNumeric In ")
        Dim objNumericPattern As Regex
        objNumericPattern = New Regex("^\d+$") 'matches at least one number
        Return objNumericPattern.IsMatch(strToCheck)
    End Function
    Shared Function IsAlphaNumeric(ByVal strToCheck As String) As Boolean
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "IsAlphaNumeric In ")
        Dim objNotAlphaNumericPattern As Regex
        ' The pattern matches any character that is not a letter, digit or word character. The
        ' function returns True when no such character is found. Since \w also covers underscore
        ' and other Unicode letters and digits, "My_DB1" passes, "my-db" fails, and an empty
        ' string passes.
        objNotAlphaNumericPattern = New Regex("[^a-zA-Z0-9\w]")
        Return Not objNotAlphaNumericPattern.IsMatch(strToCheck)
    End Function
    Private Sub chkRunSQLscript_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkRunSQLscript.CheckedChanged
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "chkRunSQLscript_CheckedChanged In ")
        If chkRunSQLscript.Checked = True Then
            grpRunSQLscript.Visible = True
        Else
            grpRunSQLscript.Visible = False
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "chkRunSQLscript_CheckedChanged Out ")
    End Sub
    Private Sub cmdBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowse.Click
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "cmdBrowse_Click In ")
        Dim folderDialog As FolderBrowserDialog
        folderDialog = New FolderBrowserDialog()
        folderDialog.ShowNewFolderButton = False
        folderDialog.Description = "Please select the folder that contains SQL scripts to run"
        ' The same three network-path checks as btnBrowseAccessDB_Click, but the only folder
        ' requirement here is that the dialog returned OK.
        If folderDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If objClsCommon.IsNetworkPath(folderDialog.SelectedPath) Then
                MessageBox.Show("Please do not select network paths or mapped drives ", UTILITY_NAME, MessageBoxButtons.OK)
            Else
                If folderDialog.SelectedPath.StartsWith("\\") Then
                    MessageBox.Show("Please do not select network paths or mapped drives ", UTILITY_NAME, MessageBoxButtons.OK)
                    ' The jump skips the "Out" log entry, as in btnBrowseAccessDB_Click.
                    GoTo Line1
                End If
                Dim root As String = System.IO.Directory.GetDirectoryRoot(folderDialog.SelectedPath)
                Dim DInfo As New DriveInfo(root)
                If DInfo.DriveType = System.IO.DriveType.Network Then
                    MessageBox.Show("Please do not select network paths or mapped drives ", UTILITY_NAME, MessageBoxButtons.OK)
                Else
                    'Only Removable & Local Drives
                    txtSQLscript.Text = folderDialog.SelectedPath
                End If
            End If
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "cmdBrowse_Click Out ")
Line1:
    End Sub
    Private Sub rdoBrowseSQL_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rdoBrowseSQL.CheckedChanged
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "rdoBrowseSQL_CheckedChanged In ")
        ' This handler and rdoPasteSQL_CheckedChanged each act only on the radio button that
        ' became checked. The text box and the browse group are always shown one at a time.
        If rdoBrowseSQL.Checked = True Then
            txtPastedSQL.Visible = False
            grpBrowseSQL.Visible = True
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "rdoBrowseSQL_CheckedChanged Out ")
    End Sub
    Private Sub rdoPasteSQL_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rdoPasteSQL.CheckedChanged
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "rdoPasteSQL_CheckedChanged In ")
        If rdoPasteSQL.Checked = True Then
            txtPastedSQL.Visible = True
            grpBrowseSQL.Visible = False
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "rdoPasteSQL_CheckedChanged Out ")
    End Sub

    Private Sub rdoExecuteSQL_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoExecuteSQL.CheckedChanged
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "rdoExecuteSQL_CheckedChanged In ")
        ' Changes the form to script-run mode. The attach frame is hidden, the database picker and
        ' Connect button are shown in place of the restore-name box, and the action button is
        ' relabelled.
        If rdoExecuteSQL.Checked = True Then
            frmAttachDB.Visible = False
            frmDBDetails.Enabled = True
            grpExecuteSQL.Visible = True
            frmDBSelection.Visible = True
            btnAction.Text = "Run Scripts on DB"
            RestoreDBname.Visible = False
            cmdConnect.Visible = True
            cmbDatabase.Visible = True
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "rdoPasteSQL_CheckedChanged Out ")
    End Sub

    Private Sub btnRunOnActiveDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRunOnActiveDB.Click
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "btnRunOnActiveDB_Click In ")
        If txtExecuteSQL.Text <> "" Then
            ' Uses the server, user and database shown in the connection labels plus strPass and
            ' TrustConnect, rather than the editable text boxes, so the script runs against the
            ' database already connected. All values are trimmed.
            RunPastedSQLScript(Trim(LabelServerName.Text), Trim(LabelUserName.Text), Trim(strPass), TrustConnect, Trim(LabelDB.Text), False, Trim(txtExecuteSQL.Text))
        Else
            MessageBox.Show("Please paste the SQL scripts to run on the database, in the box provided...", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtExecuteSQL.Focus()
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "btnRunOnActiveDB_Click Out ")
    End Sub

    Private Sub BtBrowseMDFfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtBrowseMDFfile.Click
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "BtBrowseMDFfile_Click In ")
        ' Clearing the LDF path and database name stops a newly chosen MDF from being paired with
        ' a log file or name picked for an earlier one.
        txtMdfFilePath.Clear()
        txtLdfFilePath.Clear()
        txtDbName.Clear()
        OpenFileDialog1.Filter = "(*.mdf)|*.mdf"
        ' FileName is reset and the ShowDialog result is not checked, so cancelling leaves the
        ' path box empty. BtAttachDB_Click then refuses to attach. Disabling the box means the
        ' path can only come from the dialog.
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()
        txtMdfFilePath.Text = OpenFileDialog1.FileName
        txtMdfFilePath.Enabled = False
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "BtBrowseMDFfile_Click Out ")
    End Sub

    Private Sub BtBrowseLDFfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtBrowseLDFfile.Click
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "BtBrowseLDFfile_Click In ")
        ' The filter limits the dialog to .ldf files. Cancelling leaves the box empty, which the
        ' attach step rejects while ChkLDFInclude is checked.
        OpenFileDialog1.Filter = "(*.ldf)|*.ldf"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()
        txtLdfFilePath.Text = OpenFileDialog1.FileName
        txtLdfFilePath.Enabled = False
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "BtBrowseLDFfile_Click Out ")
    End Sub

    Private Sub rdAttachDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdAttachDB.CheckedChanged
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "rdAttachDB_CheckedChanged In ")
        If rdAttachDB.Checked = True Then
            EnableControlsForAttachDB()
            ' Checking ChkLDFInclude fires its handler when the state changes, which makes the LDF
            ' controls visible.
            ChkLDFInclude.Checked = True
            ' Convert.ToString returns an empty string when no server is selected, so the length
            ' test catches a missing selection before the instance lookup runs.
            strServName = Convert.ToString(cmbServer.SelectedItem)
            If strServName.Length = 0 Then
                MessageBox.Show("Unable to fetch SQL Server and instance")
            Else
                getSQLSerInstancePath()
            End If
        Else
            DisableControlsForAttachDB()
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "rdAttachDB_CheckedChanged Out ")
    End Sub

    Public Sub getSQLSerInstancePath()
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "getSQLSerInstancePath In ")
        ' Uses strServName, which rdAttachDB_CheckedChanged sets, to get the instance name. That
        ' instance's data path is then shown in lbDbPath.
        Dim SerInstace As String = objClsCommon.GetInstanceName(strServName)
        lbDbPath.Text = GetServerDataPath(SerInstace)
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "getSQLSerInstancePath Out ")
    End Sub
    ''' <summary>
    ''' Reverses EnableControlsForAttachDB, except that grpExecuteSQL stays hidden and chkLocal stays
    ''' disabled.
    ''' </summary>
    Public Sub DisableControlsForAttachDB()
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "DisableControlsForAttachDB In ")
        cmbDatabase.Show()
        RestoreDBname.Show()
        cmdConnect.Show()
        btnAction.Visible = True
        cmdClose.Visible = True
        _lblDatabase_0.Visible = True
        frmAttachDB.Visible = False
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "DisableControlsForAttachDB Out ")
    End Sub
    Public Sub EnableControlsForAttachDB()
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "EnableControlsForAttachDB In ")
        ' Hides the connect, database-pick and main action controls so that only the attach frame
        ' and its own button remain usable.
        cmbDatabase.Hide()
        cmdConnect.Hide()
        RestoreDBname.Hide()
        btnAction.Visible = False
        cmdClose.Visible = False
        _lblDatabase_0.Visible = False
        grpExecuteSQL.Visible = False
        chkLocal.Enabled = False
        frmDBSelection.Show()
        frmAttachDB.Visible = True
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "EnableControlsForAttachDB Out ")
    End Sub
    Private Sub BtAttachDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtAttachDB.Click
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "BtAttachDB_Click In ")
        Try
            Dim connString As String = ""
            Dim strServer As String = ""
            ' SetServerWithPort must succeed before GetServerWithPort is read. On failure the
            ' database list is cleared and disabled, and the handler leaves without an "Out" log
            ' entry.
            If SetServerWithPort() = True Then
                strServer = GetServerWithPort()
                connString = objClsCommon.GetConnectionString(strServer, txtUserName.Text, txtPassword.Text, TrustConnect)
            Else
                cmbDatabase.Items.Clear()
                cmbDatabase.Enabled = False
                Exit Sub
            End If
            ''MSDE check
            If Not rdoBackUpDB.Checked And objClsCommon.IsMSDE(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect) Then
                MessageBox.Show("You are trying to Connect to MSDE for which Compass is not supported." & vbCrLf & "Please provide different SQL Server to proceed.", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                GoTo Line1
            End If

            ' A login ID is required only for SQL authentication.
            If rdoWinAuth.Checked = False And Trim(txtUserName.Text) = vbNullString Then
                MessageBox.Show("Please enter Login ID", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtUserName.Focus()
                GoTo Line1
            End If
            ''Validate SQL Server User details ; exit if invalid
            If objClsCommon.isValidLogin(strServer, txtUserName.Text, txtPassword.Text, TrustConnect) = False Then
                GoTo Line1
            End If

            ''Minimum privilege check
            If Not rdoChangeDB.Checked And IsPrivilegedServer(connString) = 0 Then
                cmbDatabase.Items.Clear()
                MessageBox.Show(MSG_INSUFFICIENT_USER_PRIVILEGE, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                GoTo Line1
            End If
            ' The database name is checked in this order: present, then IsAlphaNumeric, then not
            ' already on the server.
            If txtDbName.Text = "" Then

                MessageBox.Show("Please enter the Database Name...")
                txtDbName.Focus()
                Exit Sub
            End If
            If Not IsAlphaNumeric(txtDbName.Text) Then
                MessageBox.Show("Only alphabets, numbers and underscore are allowed in database name...", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtDbName.Focus()
                Exit Sub
            Else
                If objClsCommon.IsDatabaseExist(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect, Trim(txtDbName.Text)) Then
                    MessageBox.Show("Database already exists Please enter new database name", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtDbName.Focus()
                    Exit Sub
                End If
            End If

            If txtMdfFilePath.Text = "" Then
                MessageBox.Show("Please browse a MDF file to attach...")
                Exit Sub
            End If
            Dim connAttach As SqlConnection
            Dim cmdAttach As SqlCommand
            ' Connects with integrated Windows security and an empty Database value, so CREATE
            ' DATABASE runs in the login's default database context.
            Dim strConnAttach As String = "Server=" & cmbServer.Text & ";Database=;Integrated Security=SSPI"
            connAttach = New SqlConnection(strConnAttach)
            cmdAttach = New SqlCommand("", connAttach)
            If ChkLDFInclude.Checked = True Then
                If txtLdfFilePath.Text = "" Then
                    MessageBox.Show("Please Browse for a LDF")
                    Exit Sub
                End If
                ' Doubling "]" keeps the name inside its brackets, and doubling "'" keeps each
                ' path inside its literal. For example, name a]b becomes [a]]b], and path
                ' C:\O'Data\x.mdf becomes N'C:\O''Data\x.mdf'.
                cmdAttach.CommandText = "CREATE DATABASE [" & txtDbName.Text.Replace("]", "]]") & "] ON ( FILENAME = N'" & txtMdfFilePath.Text.Replace("'", "''") & "'), ( FILENAME = N'" & txtLdfFilePath.Text.Replace("'", "''") & "') FOR ATTACH"
            Else
                ' Without an LDF, only the MDF is listed, and SQL Server locates or rebuilds the
                ' log when it attaches.
                cmdAttach.CommandText = "CREATE DATABASE [" & txtDbName.Text.Replace("]", "]]") & "] ON ( FILENAME = '" & txtMdfFilePath.Text.Replace("'", "''") & "') FOR ATTACH"
            End If
            connAttach.Open()
            cmdAttach.ExecuteNonQuery()
            MessageBox.Show("Dtabase is attached Successfully")
            cmdAttach.Dispose()
            connAttach.Dispose()
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description & " " & ex.Message, TraceEventType.Error)
            ' Any failure in the checks or in the attach is logged with its error number and shown
            ' as a warning. Control then falls through to the "Out" entry.
            MessageBox.Show(Err.Description, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
Line1:
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "BtAttachDB_Click Out ")
    End Sub

    Private Sub ChkLDFInclude_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkLDFInclude.CheckedChanged
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "ChkLDFInclude_CheckedChanged In ")
        ' Shows or hides the LDF path box, its browse button and its label together.
        ' BtAttachDB_Click asks for an LDF only while this box is checked.
        If ChkLDFInclude.Checked = False Then
            txtLdfFilePath.Hide()
            BtBrowseLDFfile.Hide()
            LbAttachLDF.Hide()
        Else
            txtLdfFilePath.Show()
            BtBrowseLDFfile.Show()
            LbAttachLDF.Show()
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "ChkLDFInclude_CheckedChanged Out ")
    End Sub
#End Region
End Class
