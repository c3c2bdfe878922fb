' Drives the form's SQL Server work: it fills the server list, backs up and restores databases
' through objClsCommon, and reshapes the form when an operation radio button changes. It also runs
' every .sql script in a chosen folder against a database over ADODB. The methods share form
' fields such as cmbServer, txtUserName, txtPassword, TrustConnect, strInstallPath, bSilent and
' strRestorePath. rdoOperation_CheckedChanged fills Backup_fileList with bare .bak file names from
' strInstallPath\Backup, and btnRestore_Click later turns the selected name back into a full path.
Imports System.IO
Imports ADODB
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports SystemUtility
Imports System.Management
Imports Microsoft.VisualBasic.ApplicationServices
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class Form1
    Inherits System.Windows.Forms.Form


#Region "SQL Server Events Handling"

    ''' <summary>
    ''' Clears both combo boxes and fills cmbServer from one of two sources. With chkLocal checked,
    ''' it uses the local instance names from GetLocalServer; otherwise it uses the list from
    ''' objClsCommon.getSQLServerList. When at least one server was added, it selects the first and
    ''' calls existservercheck. Exceptions are only logged and never shown to the user.
    ''' </summary>
    Private Sub LoadSQLServerList()

        My.Application.Log.WriteEntry(Now.ToString & "  ::  LoadSQLServerList In ")
        Try

            Dim i As Integer
            Dim arrServer As String()

            Dim strServer As String
            cmbDatabase.Items.Clear()
            cmbServer.Items.Clear()

            ' bInit ensures CheckSilentInstall runs only on the first call that gets this far.
            ' Later reloads skip it.
            If Not bInit Then
                CheckSilentInstall()
                bInit = True
            End If

            If chkLocal.CheckState = System.Windows.Forms.CheckState.Checked Then
                strServer = GetLocalServer()
                If strServer.Length > 0 Then
                    ' GetLocalServer yields comma-separated instance names. For example,
                    ' "MSSQLSERVER,SQLEXPRESS" on machine pc1 adds "PC1" and "PC1\SQLEXPRESS". The
                    ' default instance name maps to the bare machine name, compared
                    ' case-insensitively. The machine name is upper-cased, while a named instance
                    ' keeps its own casing.
                    arrServer = strServer.Split(","c)
                    Dim strMachineName As String = System.Environment.MachineName
                    For i = 0 To UBound(arrServer)
                        If UCase(arrServer(i)) <> UCase("MSSQLSERVER") Then
                            cmbServer.Items.Add(UCase(strMachineName) & "\" & arrServer(i))
                        Else
                            cmbServer.Items.Add(UCase(strMachineName))
                        End If
                    Next
                Else
                    ' With no local instance, a silent run only logs. The Exit Sub leaves both
                    ' combo boxes empty, and because it skips everything after End Try, the OUT
                    ' log entry is not written on this path.
                    If bSilent = False Then
                        System.Windows.Forms.MessageBox.Show("SQL Server is not available in this machine", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                    Else
                        My.Application.Log.WriteEntry(Now.ToString & "  ::  LoadSQLServerList : SQL Server is not available in this machine ")
                    End If
                    Exit Sub
                End If

            Else
                arrServer = VB6.CopyArray(objClsCommon.getSQLServerList(bSilent))
                My.Application.Log.WriteEntry(Now.ToString & "  ::   LoadSQLServerList:: strServers =  " & arrServer.ToString)
                ' UBound of an empty array is -1, so an empty result adds nothing and leaves
                ' existservercheck uncalled.
                If UBound(arrServer) >= 0 Then
                    For i = 0 To UBound(arrServer)
                        cmbServer.Items.Add(arrServer(i))
                    Next
                End If
            End If

            If (cmbServer.Items.Count > 0) Then
                cmbServer.SelectedIndex = 0
                existservercheck()
            End If


        Catch ex As Exception
            ' Inside the Catch, Err.Number and Err.Description describe the same exception as ex,
            ' so the log line carries both the VB error number and the message.
            My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description & " " & ex.Message, TraceEventType.Error)

        End Try
        My.Application.Log.WriteEntry(Now.ToString & "  ::  LoadSQLServerList OUT ")
    End Sub

#End Region

#Region "Backup"

    ''' <summary>
    ''' Checks inputs in order: server, then the login ID (only when SQL authentication is chosen),
    ''' then the database. The first missing value shows a warning and stops. Otherwise
    ''' BackUpDatabase runs, and the success message shows strBackupFilePath as it stands after that
    ''' call.
    ''' </summary>
    Private Sub btnBackUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        My.Application.Log.WriteEntry(Now.ToString & "  ::  btnBackUp_Click In ")
        Try
            If cmbServer.Text = Nothing Then
                System.Windows.Forms.MessageBox.Show("Please select the Server Name", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            ElseIf txtUserName.Text = Nothing And rdoSqlAuth.Checked = True Then
                System.Windows.Forms.MessageBox.Show("Please enter the Login ID", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            ElseIf cmbDatabase.Text = Nothing Then
                System.Windows.Forms.MessageBox.Show("Please select the Database Name", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Else

                Dim bCreateBackup As Boolean = False
                Dim strBackupFilePath As String = ""
                bCreateBackup = objClsCommon.BackUpDatabase(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect, cmbDatabase.Text, strInstallPath, strBackupFilePath)
                ' A False return produces no message in this method.
                If bCreateBackup = True Then
                    System.Windows.Forms.MessageBox.Show("Database Backup created Successfully.File is stored in the following path  " & vbCrLf & strBackupFilePath, UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)

                End If
            End If

        Catch ex As Exception
            ' Any exception is logged and then reported with one generic backup-failure message.
            My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description & " " & ex.Message, TraceEventType.Error)
            System.Windows.Forms.MessageBox.Show("Creating Backup of Database Failed", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
        My.Application.Log.WriteEntry(Now.ToString & "  ::  btnBackUp_Click OUT ")

    End Sub

#End Region

#Region "Restore"

    ''' <summary>
    ''' Runs a chain of checks before restoring, and the first failing check stops the chain. The
    ''' order is: backup file chosen, server, login ID, non-empty target name, IsValidDBName,
    ''' isValidLogin, not MSDE, name not already used, allowed characters, and sufficient privilege.
    ''' Only then does RestoreDatabase run, followed by a compatibility check and an optional switch
    ''' to the new database. The connection string is built before any check and is used only by the
    ''' privilege check.
    ''' </summary>
    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        My.Application.Log.WriteEntry(Now.ToString & "  ::  btnRestore_Click In ")

        Try
            Dim strConnectionString As String = ""
            strConnectionString = objClsCommon.GetConnectionString(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect)

            ' strRestorePath is a form-level field and is overwritten here even if a later check
            ' fails. The list holds only file names, so the full path is rebuilt. For example,
            ' strInstallPath "C:\App" with "db1.bak" gives "C:\App\Backup\db1.bak".
            strRestorePath = Backup_fileList.Text
            If strRestorePath = Nothing Then
                System.Windows.Forms.MessageBox.Show("Please select the Backup file", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Else
                strRestorePath = strInstallPath & "\Backup\" & strRestorePath

                If cmbServer.Text = Nothing Then
                    System.Windows.Forms.MessageBox.Show("Please select the Server Name", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                ElseIf txtUserName.Text = Nothing And rdoSqlAuth.Checked = True Then
                    System.Windows.Forms.MessageBox.Show("Please enter the Login ID", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                ElseIf RestoreDBname.Text = Nothing Then
                    System.Windows.Forms.MessageBox.Show("Please enter the DataBase name", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                    RestoreDBname.Focus()
                ElseIf objClsCommon.IsValidDBName(Trim(RestoreDBname.Text), Trim(cmbServer.Text)) = False Then
                    RestoreDBname.Focus()
                Else
                    ' If isValidLogin returns False, this method shows nothing further and the
                    ' restore is not attempted.
                    If objClsCommon.isValidLogin(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect) = True Then
                        If objClsCommon.IsMSDE(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect) = True Then
                            System.Windows.Forms.MessageBox.Show("You are trying to Connect to MSDE where Compass is not supported." & vbCrLf & "Please provide different SQL Server to proceed.", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                            cmbServer.Focus()
                        ElseIf objClsCommon.IsDatabaseExist(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect, Trim(RestoreDBname.Text)) = True Then
                            System.Windows.Forms.MessageBox.Show("Database already exists Please enter new database name", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                            RestoreDBname.Focus()

                        ElseIf Not IsAlphaNumeric(RestoreDBname.Text) Then
                            System.Windows.Forms.MessageBox.Show("Only alphabets, numbers and underscore are allowed in database name...", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                            RestoreDBname.Focus()
                        ElseIf IsPrivilegedServer(strConnectionString) = False Then

                            System.Windows.Forms.MessageBox.Show(MSG_INSUFFICIENT_USER_PRIVILEGE, UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)

                        ElseIf objClsCommon.RestoreDatabase(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect, Trim(RestoreDBname.Text), strRestorePath, strInstallPath) = True Then

                            Dim bIsCompatibleDB As Boolean = False
                            ' Authentication is passed here as rdoWinAuth.Checked, with trimmed
                            ' credentials, rather than as TrustConnect.
                            bIsCompatibleDB = IsCompatibleDatabase(Trim(cmbServer.Text), Trim(RestoreDBname.Text), Trim(txtUserName.Text), Trim(txtPassword.Text), rdoWinAuth.Checked)
                            If bIsCompatibleDB = True Then
                                ' Yes passes the restored name and server to ChangeDatabase. No
                                ' leaves the restored database on the server without changing
                                ' anything else.
                                If System.Windows.Forms.MessageBox.Show("Restored database successfully.Press Yes to use this database as an active database. ", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Information) = System.Windows.Forms.DialogResult.Yes Then ' User chose Yes. 
                                    ChangeDatabase(Trim(RestoreDBname.Text), Trim(cmbServer.Text))
                                End If
                            Else
                                System.Windows.Forms.MessageBox.Show("Restored database successfully.Restored database is not a valid compass database", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description & " " & ex.Message, TraceEventType.Error)
            ' The two listed error numbers get a specific message. If the text reports that the
            ' account's password must be changed, a fixed explanation is shown; otherwise
            ' FormatErrorMessage rewrites ex.Message. Every other error shows a generic
            ' restore-failure message.
            Select Case (Err.Number)
                Case -2147467259, -2147217843
                    Dim strErrMsg As String = String.Empty

                    If ex.Message.Contains("Reason: The password of the account must be changed") Then
                        strErrMsg = "The password needs to be changed for the User hence login failed. Password can be changed using tools like SQL Server Management Studio. Please try connecting to the Database again after changing the User Password."
                    Else
                        strErrMsg = objClsCommon.FormatErrorMessage(ex.Message)
                    End If

                    System.Windows.Forms.MessageBox.Show(strErrMsg, UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Case Else
                    System.Windows.Forms.MessageBox.Show("Restoring Database Failed", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Select

        End Try
        My.Application.Log.WriteEntry(Now.ToString & "  ::  btnRestore_Click OUT ")
    End Sub

#End Region

#Region " Changing Database "

    ''' <summary>
    ''' One handler serves five radio buttons. CheckedChanged fires for the button being cleared as
    ''' well as the one being set, so the common reset at the top and bottom runs for both senders.
    ''' The per-operation branches test Checked, so only the newly checked button lays out its
    ''' panels.
    ''' </summary>
    Private Sub rdoOperation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoRestoreDB.CheckedChanged, rdoChangeDB.CheckedChanged, rdoBackUpDB.CheckedChanged, rdDeleteDB.CheckedChanged, rdoSecure.CheckedChanged
        My.Application.Log.WriteEntry(Now.ToString & "  ::  rdoOperation_CheckedChanged In ")
        frmAttachDB.Visible = False
        txtPassword.Clear()
        txtUserName.Clear()
        btnAction.Enabled = True
        frmDBDetails.Show()

        SecureDB.Hide()
        If rdoChangeDB.Checked Then
            txtPortNo.Visible = True
            LabelPort.Visible = True
        Else
            txtPortNo.Visible = False
            LabelPort.Visible = False
        End If

        ' rdoExecuteSQL is not in this handler's list, but its state still decides whether
        ' grpExecuteSQL stays visible.
        If Not rdoExecuteSQL.Checked Then
            grpExecuteSQL.Visible = False
        End If

        ' Branches are chosen by comparing the sender's caption text. Renaming a button's caption
        ' makes its branch stop matching, and only the common reset then runs.
        If CType(sender, System.Windows.Forms.RadioButton).Text = "Change Database" And CType(sender, System.Windows.Forms.RadioButton).Checked = True Then

            frmAttachDB.Visible = False
            frmDBDetails.Enabled = True
            chkLocal.Enabled = True
            grpBakFiles.Hide()
            cmbDatabase.Show()
            cmdConnect.Show()

            RestoreDBname.Hide()
            Backup_fileList.Hide()
            lbl_Bak_File.Hide()
            lblBackPath.Hide()
            grpInputAccess.Hide()
            frmDBSelection.Show()
            EnableSQLServerControls(True)
        ElseIf CType(sender, System.Windows.Forms.RadioButton).Text = "Restore/Purge Database" And CType(sender, System.Windows.Forms.RadioButton).Checked = True Then
            'Restore/Purge coding
            Dim strserver As String = GetLocalServer()
            ' With no local SQL Server instance, the details panel is disabled so no restore can
            ' be started. The message is skipped in silent mode, but the event is always logged.
            If strserver Is Nothing Or strserver.Length <= 0 Then
                If bSilent = False Then
                    System.Windows.Forms.MessageBox.Show("SQL server is not installed hence you cannot Restore Database", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                End If
                frmDBDetails.Enabled = False
                My.Application.Log.WriteEntry(Now.ToString & "  ::  SQL server is not installed.You cannot Restore Database", TraceEventType.Error)
            Else
                ' Checking rdRestore selects the restore sub-mode by default. The target name is
                ' prefilled with a default database name that the user can edit.
                rdRestore.Checked = True
                frmDBDetails.Enabled = True
                RestoreDBname.Text = "CompassDefaultDB"
                cmbDatabase.Hide()
                cmdConnect.Hide()
                grpInputAccess.Hide()
                RestoreDBname.Show()
                Backup_fileList.Show()
                lbl_Bak_File.Show()
                lblBackPath.BackColor = System.Drawing.Color.PaleTurquoise
                lblBackPath.Show()
                frmDBSelection.Hide()
                grpBakFiles.Show()
                ' Restore, Backup and Delete all force the Local option on and then lock it.
                If chkLocal.CheckState <> System.Windows.Forms.CheckState.Checked Then
                    chkLocal.CheckState = System.Windows.Forms.CheckState.Checked
                End If
                chkLocal.Enabled = False

                Dim strBakDirPath As String = strInstallPath & "\Backup"
                ' The Backup folder is created if missing, so GetFiles below always has a
                ' directory to read.
                If Not System.IO.Directory.Exists(strBakDirPath) Then
                    System.IO.Directory.CreateDirectory(strBakDirPath)
                End If

                ' The folder path is wrapped in double quotes only for display in the label and
                ' the message.
                Dim strDirPath As String = """" & strBakDirPath & """"
                lblBackPath.Text = "Lists only backup files (*.bak) present at" & strDirPath & "." & vbCr & "To Restore/Purge database Place all .bak files in" & strDirPath
                Dim dir As New IO.DirectoryInfo(strBakDirPath)
                ' Only *.bak files directly in the folder are listed, by name alone.
                ' btnRestore_Click later joins the chosen name to the same folder. With no files,
                ' the details panel and the file group are disabled; otherwise the first file is
                ' preselected.
                Dim arrList() As IO.FileInfo = dir.GetFiles("*.bak")


                Backup_fileList.Items.Clear()
                If arrList.Length <= 0 Then
                    If bSilent = False Then
                        System.Windows.Forms.MessageBox.Show("There are no backup files (*.bak) in " & strDirPath & vbCr & "To Restore/Purge a backup file, appropriate .bak file should be placed at" & strDirPath, UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                    Else
                        My.Application.Log.WriteEntry(Now.ToString & "  ::  There are no backup files (*.bak)")
                    End If
                    frmDBDetails.Enabled = False
                    grpBakFiles.Enabled = False
                Else
                    grpBakFiles.Enabled = True
                    For Each objBakFile As IO.FileInfo In arrList
                        Backup_fileList.Items.Add(objBakFile.Name)
                    Next
                    If Backup_fileList.Items.Count > 0 Then
                        Backup_fileList.SelectedIndex = 0
                    End If
                End If
            End If


        ElseIf CType(sender, System.Windows.Forms.RadioButton).Text = "Backup Database" And CType(sender, System.Windows.Forms.RadioButton).Checked = True Then
            frmAttachDB.Visible = False
            Dim strServer As String = GetLocalServer()
            If strServer Is Nothing Or strServer.Length <= 0 Then
                frmDBDetails.Enabled = False
                ' Unlike the other branches, this message is shown even in silent mode.
                System.Windows.Forms.MessageBox.Show("SQL server is not installed hence you cannot create Backup of the Database", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                My.Application.Log.WriteEntry(Now.ToString & "  ::  SQL server is not installed.You cannot Backup Database")
            Else
                EnableSQLServerControls(True)
                frmDBDetails.Enabled = True
                cmbDatabase.Show()
                cmdConnect.Show()
                RestoreDBname.Hide()
                Backup_fileList.Hide()
                lbl_Bak_File.Hide()
                lblBackPath.Hide()
                grpInputAccess.Hide()
                grpBakFiles.Hide()
                frmDBSelection.Show()
                If chkLocal.CheckState <> System.Windows.Forms.CheckState.Checked Then
                    chkLocal.CheckState = System.Windows.Forms.CheckState.Checked
                End If
                chkLocal.Enabled = False
            End If

        ElseIf CType(sender, System.Windows.Forms.RadioButton).Text = "Delete Database" And CType(sender, System.Windows.Forms.RadioButton).Checked = True Then

            Dim strServer As String = GetLocalServer()
            If strServer Is Nothing Or strServer.Length <= 0 Then
                frmDBDetails.Enabled = False
                If bSilent = False Then
                    System.Windows.Forms.MessageBox.Show("SQL server is not installed hence you cannot create Backup of the Database", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                End If
                My.Application.Log.WriteEntry(Now.ToString & "  ::  SQL server is not installed.You cannot Backup Database")

            Else
                EnableSQLServerControls(True)
                frmDBDetails.Enabled = True
                cmbDatabase.Show()
                cmdConnect.Show()
                RestoreDBname.Hide()
                Backup_fileList.Hide()
                lbl_Bak_File.Hide()
                lblBackPath.Hide()
                grpInputAccess.Hide()
                grpBakFiles.Hide()
                frmDBSelection.Show()
                If chkLocal.CheckState <> System.Windows.Forms.CheckState.Checked Then
                    chkLocal.CheckState = System.Windows.Forms.CheckState.Checked
                End If
                chkLocal.Enabled = False
            End If

        ElseIf CType(sender, System.Windows.Forms.RadioButton).Text = "Secure Database" And CType(sender, System.Windows.Forms.RadioButton).Checked = True Then

            ' The Secure branch swaps the details panel for the SecureDB panel and shrinks the
            ' form to 320 pixels high. The branches above do not set the height again.
            frmDBDetails.Hide()
            'Secure Database Tab Section
            SecureDB.Show()
            Me.Height = 320

        End If

        ' The action button takes the sender's caption. When the restore operation is selected, it
        ' takes the caption of whichever of rdRestore or rdPurge is checked instead.
        btnAction.Text = CType(sender, System.Windows.Forms.RadioButton).Text
        If rdoRestoreDB.Checked Then
            If rdRestore.Checked Then
                btnAction.Text = rdRestore.Text
            ElseIf rdPurge.Checked Then
                btnAction.Text = rdPurge.Text
            End If
        End If
        ' Every operation change resets authentication to SQL login and reselects the first
        ' server, so the cleared credentials must be entered again.
        rdoSqlAuth.Checked = True
        If (cmbServer.Items.Count > 0) Then
            cmbServer.SelectedIndex = 0
            existservercheck()
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  rdoOperation_CheckedChanged OUT ")

    End Sub

#End Region

#Region "Run the SQL Script Source"

    ''' <summary>
    ''' Opens one ADODB connection to strDBName and executes every .sql file in strSQLScriptPath,
    ''' batch by batch, then shows a completion message. The connection string uses integrated
    ''' security when strTrust equals DEF_YES, otherwise Uid and Pwd. If the folder does not exist,
    ''' only a warning is shown. The ByRef arguments are read but not assigned in this method.
    ''' </summary>
    Private Sub RunBrowsedSQLScripts(ByRef strServer As String, _
                                     ByRef strUser As String, _
                                     ByRef strPass As String, _
                                     ByRef strTrust As String, _
                                     ByRef strDBName As String, _
                                     ByVal Execute_Query As Boolean, _
                                     ByVal strSQLScriptPath As String)

        My.Application.Log.WriteEntry(Now.ToString & "  ::  RunBrowsedSQLScripts In ")

        If System.IO.Directory.Exists(strSQLScriptPath) Then
            Dim DbADOconnection As ADODB.Connection
            Dim arrList() As String
            Dim strFilePath As String

            Dim strConnString As String
            Dim strConnMasterString As String
            If strTrust = DEF_YES Then
                ' All parts are trimmed before joining. For example, server " SRV1 " and database
                ' "Sales" give "Server=SRV1;Database=Sales;Trusted_Connection=" followed by
                ' strTrust, after strProvider.
                strConnString = strProvider & "Server=" & Trim(strServer) & ";Database=" & Trim(strDBName) & ";Trusted_Connection=" & Trim(strTrust) & ";"
                strConnMasterString = strProvider & "Server=" & Trim(strServer) & ";Database=master;Trusted_Connection=" & Trim(strTrust) & ";"

            Else
                strConnString = strProvider & "Server=" & Trim(strServer) & ";Database=" & Trim(strDBName) & _
                                ";Uid=" & Trim(strUser) & ";Pwd=" & Trim(strPass) & ";"

                strConnMasterString = strProvider & "Server=" & Trim(strServer) & ";Database=master" & _
                                      ";Uid=" & Trim(strUser) & ";Pwd=" & Trim(strPass) & ";"
            End If

            ' GetFiles without a search option reads only the top folder, not subfolders. The
            ' files run in the order GetFiles returns them, which is not guaranteed to be sorted.
            arrList = IO.Directory.GetFiles(strSQLScriptPath, "*.sql")
            DbADOconnection = New ADODB.Connection
            ' A failure to open the connection is not caught in this method, so no script runs and
            ' the final message is not shown.
            DbADOconnection.Open(strConnString)
            DbADOconnection.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            For Each strFilePath In arrList
                If IO.File.Exists(strFilePath) Then
                    Dim strReader As New IO.StreamReader(strFilePath)
                    ' Each batch between lines that hold only GO is sent as one command, so a
                    ' statement may span several lines.
                    For Each strBatch As String In System.Text.RegularExpressions.Regex.Split(strReader.ReadToEnd(), "^\s*GO\s*$", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        Try
                            ' DoEvents keeps the window responsive between batches, but it also
                            ' lets other queued UI events run in the middle of the script loop.
                            Application.DoEvents()
                            If Trim(strBatch) <> "" Then DbADOconnection.Execute(strBatch)
                        Catch ex As Exception
                            ' An error in one batch is reported and logged, and execution continues
                            ' with the next batch. One script can therefore raise many messages and
                            ' leave partial changes.
                            System.Windows.Forms.MessageBox.Show("Error in executing sql script :- " & strFilePath & " on database..." & vbCrLf & ex.Message, UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                            My.Application.Log.WriteEntry(Now.ToString & "  ::  Error in " & strFilePath & " :- " & ex.Message)
                        End Try
                    Next
                    strReader.Close()
                End If
            Next
            DbADOconnection.Close()
            DbADOconnection = Nothing
            ' "Done !" is shown after every file has been processed, including when some batches
            ' failed and were reported above.
            System.Windows.Forms.MessageBox.Show("Done !", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        Else
            System.Windows.Forms.MessageBox.Show("Please choose an existing directory that contains "".sql"" script files to execute...", UTILITY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  RunBrowsedSQLScripts Out ")
    End Sub

#End Region

End Class
