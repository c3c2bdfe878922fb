' Provides the database upgrade, Access-to-SQL migration and database delete actions of the
' utility's main form. Each action reads the server, credential and database fields on the form
' and validates them through objClsCommon. It then either runs SQL scripts and external programs
' or calls backup and delete routines. The shared TrustConnect value, set by existservercheck from
' the authentication radio buttons, picks Windows or SQL logins for later calls, so
' existservercheck must run after the server or authentication choice changes. Errors are logged
' through My.Application.Log, and the migration and delete actions turn them into message boxes.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports System
Imports System.IO
Imports System.IO.File
Imports System.Management
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports ODBCUtil
Imports System.Security.Principal

Partial Friend Class Form1
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Matches the typed server name against DEF_INSTANCE to decide whether the credential fields
    ''' are pre-filled and locked, or cleared and unlocked for the user to fill in.
    ''' </summary>
    Private Sub existservercheck()
        'Description: This function is to verify if the server entered exists. If server exists then logon credentials is filled accordingly

        'Input parameters    : None()
        'Output parameters   : None()
        'Return value        : None

        My.Application.Log.WriteEntry(Now.ToString & "  ::  existservercheck In ")
        Dim blnExistServer As Boolean
        Dim i As Integer
        Try
            blnExistServer = False
            Dim strBreak() As String
            ' A name such as "HOST\INST" splits into two parts, "HOST" and "INST", and each part
            ' is compared lower-cased; a name without a backslash gives one part and skips the
            ' loop entirely.
            strBreak = cmbServer.Text.Split("\"c)
            If strBreak.Length > 1 Then 'count > 1 implies that instantname is specified in the server
                For i = 0 To strBreak.Length - 1
                    If LCase(strBreak(i)) = DEF_INSTANCE Then
                        rdoSqlAuth.Checked = True
                        txtUserName.Text = DEF_USER_NAME
                        txtPassword.Text = DEF_PASSWORD
                        rdoSqlAuth.Enabled = False
                        rdoWinAuth.Enabled = False
                        txtUserName.Enabled = False
                        txtPassword.Enabled = False
                        _lblUserName_0.Enabled = False
                        lblPassword.Enabled = False
                        blnExistServer = True
                    End If
                Next
            End If
            ' Whenever no part matches, any user name or password already typed is wiped, so
            ' switching servers always needs the credentials re-entered.
            If Not blnExistServer Then
                txtUserName.Clear()
                txtPassword.Clear()
                rdoSqlAuth.Enabled = True
                rdoWinAuth.Enabled = True
                txtUserName.Enabled = True
                txtPassword.Enabled = True
                _lblUserName_0.Enabled = True
                lblPassword.Enabled = True
            End If
            ' If neither radio button is checked, TrustConnect keeps whatever value it had before.
            If rdoWinAuth.Checked Then
                TrustConnect = DEF_YES
            ElseIf rdoSqlAuth.Checked Then
                TrustConnect = DEF_NO
            End If
            ' The database list belongs to the previous server, so it is emptied and locked until
            ' databases are loaded again for the new server.
            cmbDatabase.Enabled = False
            cmbDatabase.Items.Clear()
        Catch ex As System.Exception
            My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description & " " & ex.Message, TraceEventType.Error)
            ' In silent mode the error is only logged and the caller carries on; otherwise it is
            ' raised again to the caller.
            If bSilent = False Then
                Err.Raise(Err.Number, Err.Source, Err.Description)
            End If
        End Try
        My.Application.Log.WriteEntry(Now.ToString & "  ::  existservercheck Out ")
    End Sub

    ''' <summary>
    ''' Sets the database compatibility level, then runs each upgrade script file in order through
    ''' the server's command-line tool, and finally calls EncryptDecryptUserPasswords with True on
    ''' the same connection string.
    ''' </summary>
    Private Sub UpdateDatabase(ByRef strServer As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrust As String, ByRef strDBName As String, ByVal Execute_Query As Boolean)
        ' Description   : This function sets the database compatibility level and executes Database upgrade scripts.
        '
        ' Parameters    : String , Database Name
        '                 Execute_Query: True for SQL Database, False for MSDE Database.
        ' Return value  : None

        My.Application.Log.WriteEntry(Now.ToString & "  ::  UpdateDatabase In ")
        ' The whole form stays disabled while scripts run; the Finally block turns it back on even
        ' when an exception is rethrown.
        Me.Enabled = False
        lblPleaseWait.Visible = True

        Dim DestinationPath As String
        Dim objConn As ADODB.Connection
        Dim strFilename As String
        Dim strFileNames As ArrayList
        Dim sqlFileListPathForServer As String
        Dim strSP, strConnString As String
        Dim srSQLFiles As StreamReader
        Dim iFile As Integer
        Dim strShortPath, strToolArgs As String
        Dim serverInstanceName As String
        Dim serverToolsPath As String

        Try
            'Connectivity string for SQL Server Settings
            If strTrust = DEF_YES Then
                ' A Windows login puts Trusted_Connection in the string; otherwise the SQL user
                ' and password are sent as Uid and Pwd.
                strConnString = strProvider & "Server=" & Trim(strServer) & ";" & "Database=" & Trim(strDBName) & ";" & "Trusted_Connection=" & Trim(strTrust) & ";"
            Else
                strConnString = strProvider & "Server=" & Trim(strServer) & ";" & "Database=" & Trim(strDBName) & ";" & "Uid=" & Trim(strUser) & ";" & "Pwd=" & Trim(strPass) & ";"
            End If
            ' Single quotes in the name are doubled for the N'...' literal, so a database named
            ' O'Brien is sent as N'O''Brien'.
            strSP = "EXEC sp_dbcmptlevel N'" & Microsoft.VisualBasic.Replace(Trim(strDBName), "'", "''") & "', 80;"
            objConn = New ADODB.Connection
            objConn.Open(strConnString)
            ' A failure here is logged and ignored, so the upgrade scripts still run at the old
            ' compatibility level.
            Try
                objConn.Execute(strSP)
            Catch ex As Exception
                'If sp_dbcmptlevel is not working, then instead of showing error to user, we log that the compatibility level is not changed.
                My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "Exception caught in executing sp_dbcmptlevel :: " & ex.Message)
            End Try
            objConn.Close()
            If Not objConn Is Nothing Then
                objConn = Nothing
            End If
            My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "UpdateDatabase sp_dbcmptlevel executed")


            'Database files for PLDB
            strFileNames = New ArrayList
            ' These seven fixed script names always run first and in this order, ahead of any
            ' extra names read from the list file.
            strFileNames.Add("compassDB1.sql")
            strFileNames.Add("NorvibexDownloadDrop.sql")
            strFileNames.Add("NorvibexDownloadTables_SQL.sql")
            strFileNames.Add("NorvibexDownloadRecords_SQL.sql")
            strFileNames.Add("MDLForSQL.sql")
            strFileNames.Add("SQLTableRecords.sql")
            strFileNames.Add("ReleaseRecords_Norvibex.sql")

            DestinationPath = GetCompass20InstallPath() & "\Database\"
            sqlFileListPathForServer = DestinationPath & "SQLFileList_Server.txt"
            ' Each line of the optional list file is appended as one more script name, relative to
            ' the Database folder, and runs after the fixed seven.
            If File.Exists(sqlFileListPathForServer) = True Then
                srSQLFiles = New StreamReader(sqlFileListPathForServer)
                While srSQLFiles.EndOfStream() = False
                    strFileNames.Add(srSQLFiles.ReadLine())
                End While
                srSQLFiles.Close()
            End If

            ' The tool path is looked up once per call from the instance part of the server name
            ' and reused for every script.
            serverInstanceName = objClsCommon.GetInstanceName(strServer)
            serverToolsPath = GetServerToolPath(serverInstanceName)

            For iFile = 0 To strFileNames.Count - 1
                strFilename = DestinationPath + strFileNames.Item(iFile)
                ' Names whose file is not present are skipped without any message or log entry.
                If File.Exists(strFilename) = True Then
                    ' GetShortPathName fills a space-padded buffer as long as the long path, and
                    ' the trim removes the padding; the short form is needed because the -i
                    ' argument is not quoted.
                    strShortPath = Space(strFilename.Length)
                    GetShortPathName(strFilename, strShortPath, strFilename.Length)
                    strFilename = strShortPath.Trim
                    strToolArgs = String.Empty

                    If strTrust = DEF_YES Then
                        strToolArgs = String.Format(" -S {0} -d {1} -i {2}", strServer, strDBName, strFilename)
                    Else
                        strToolArgs = String.Format(" -S {0} -d {1} -i {2} -U {3} -P {4}", strServer, strDBName, strFilename, strUser, strPass)
                    End If

                    ' Each script runs to completion before the next one starts, so later scripts
                    ' can depend on objects made by earlier ones.
                    objClsCommon.LaunchAppAndWait(serverToolsPath, strToolArgs)
                End If
            Next

            ' Runs only after every script has been launched; an exception from any earlier step
            ' skips it.
            EncryptDecryptUserPasswords(strConnString, True)

        Catch ex As Exception
            My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "Exception caught :: " & ex.Message)
            ' The caller must not report the update as done.
            Throw
        Finally
            ' The form is re-enabled on success and on failure.
            lblPleaseWait.Visible = False
            Me.Enabled = True
        End Try
        My.Application.Log.WriteEntry(Now.ToString & "  ::  UpdateDatabase Out ")
    End Sub

    ''' <summary>
    ''' Fires both when this radio button is checked and when it is unchecked; the layout changes
    ''' apply only to the checked "Migrate Access DB" case.
    ''' </summary>
    Private Sub rdMigrateAccess_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdMigrateAccess.CheckedChanged
        ' Description   : This function is for checking which radio button has been checked and on basis of it enabling / visibling the controls on the screen.
        '
        ' Parameters    : Sender as Object, which contains a reference to the control/object that raised the event
        '                 e as System.EventArgs, which contains the event data.
        ' Return Value  : None

        My.Application.Log.WriteEntry(Now.ToString & "  ::  rdMigrateAccess_CheckedChanged In ")
        frmAttachDB.Visible = False
        btnAction.Enabled = True
        blnCalledFromMigration = False
        ' The caption text, not the control's identity, decides the branch, so changing the
        ' button's Text disables the migration layout.
        If (CType(sender, RadioButton).Text = "Migrate Access DB") And (CType(sender, RadioButton).Checked = True) Then
            grpExecuteSQL.Visible = False
            frmAttachDB.Visible = False
            Dim strLocalServer As String
            strLocalServer = GetLocalServer()
            ' Without a local SQL Server the details frame is disabled, so no migration can be
            ' started from this screen.
            If strLocalServer Is Nothing OrElse strLocalServer.Length <= 0 Then
                If bSilent = False Then
                    MessageBox.Show("SQL server is not installed hence you cannot Migrate Access Database to SQL Server", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                frmDBDetails.Enabled = False
                My.Application.Log.WriteEntry(Now.ToString & "  ::  " & "SQL server is not installed.You cannot Migrate Access Database to SQL Server", TraceEventType.Error)
            Else
                ' Sets up the migration layout with a default target name, hides the restore and
                ' backup controls, shows the Access path inputs and forces the local-server box
                ' on.
                frmDBDetails.Enabled = True
                RestoreDBname.Text = "CompassDefaultDB"
                cmbDatabase.Hide()
                cmdConnect.Hide()
                RestoreDBname.Show()
                Backup_fileList.Hide()
                lbl_Bak_File.Hide()
                lblBackPath.Hide()
                grpBakFiles.Hide()
                frmDBSelection.Hide()
                grpInputAccess.Show()
                lblAccessDBMig.Text = "Please take a backup of your Access Database before migration starts..." & vbCrLf & "Note:- The corrupted DateTime data in your Access DB will get corrected during migration, will be reset to 01/01/1753"
                lblAccessDBMig.Show()
                If chkLocal.CheckState <> CheckState.Checked Then
                    chkLocal.CheckState = CheckState.Checked
                End If
                chkLocal.Enabled = False
            End If
        Else
            lblAccessDBMig.Text = ""
        End If
        ' The action button caption follows the sender's text whether it was checked or unchecked.
        btnAction.Text = CType(sender, RadioButton).Text
        EnableSQLServerControls(True)
        ' SQL authentication is selected before existservercheck runs, so with a non-empty server
        ' list TrustConnect ends up as DEF_NO.
        rdoSqlAuth.Checked = True
        ' With an empty server list existservercheck is not called, and TrustConnect and the
        ' credential fields keep their earlier state.
        If cmbServer.Items.Count > 0 Then
            cmbServer.SelectedIndex = 0 'Set the 1st item as selected
            existservercheck()
        End If
        chkLocal.Enabled = False
        My.Application.Log.WriteEntry(Now.ToString & "  ::  rdMigrateAccess_CheckedChanged OUT ")
    End Sub

    ''' <summary>
    ''' Checks the inputs one at a time and stops at the first failure. It then asks for an admin
    ''' login, grants NETWORK SERVICE access to the Access path and runs the external migration
    ''' program. Finally it either makes the new database active or upgrades it.
    ''' </summary>
    Private Sub migration(ByVal sender As Object, ByVal e As EventArgs)
        ' Description   : This function connects to the SQL server to create the Compass database.
        '
        ' Parameters    : sender as Object, which contains a reference to the control/object that raised the event
        '                 e as System.EventArgs, which contains the event data.
        '
        ' Return Value  : None

        My.Application.Log.WriteEntry(Now.ToString & "  ::  migration In ")
        Try
            Dim ServerString As String
            ServerString = ""
            ' The connection string is built before the fields are validated; it is used only by
            ' the privilege check further down.
            ServerString = objClsCommon.GetConnectionString(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect)
            ' In Visual Basic a String compared with Nothing by = is also true for an empty
            ' string, so a blank field fails this test.
            If (cmbServer.Text = Nothing) Then
                MessageBox.Show("Please select the Server Name", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ElseIf ((txtUserName.Text = Nothing) And rdoSqlAuth.Checked = True) Then    'if UserName is null
                MessageBox.Show("Please enter the Login ID", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ElseIf (RestoreDBname.Text = Nothing) Then
                MessageBox.Show("Please enter the DataBase name", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                RestoreDBname.Focus()
            ElseIf objClsCommon.IsValidDBName(Trim(RestoreDBname.Text), Trim(cmbServer.Text)) = False Then
                RestoreDBname.Focus()
            ElseIf (objClsCommon.isValidLogin(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect)) Then
                ' The Access path must be reported valid by a return value of exactly 1; any other
                ' value ends the method silently.
                If (objClsCommon.validateInputAccessDBPath(lblAccessDBPath.Text.Trim) = 1) Then
                    If (objClsCommon.IsMSDE(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect)) Then
                        MessageBox.Show("You are trying to Connect to MSDE where Compass is not supported." & vbCrLf & _
                                        "Please provide different SQL Server to proceed.", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        cmbServer.Focus()
                    ElseIf Is64BitInstance(objClsCommon.GetInstanceName(cmbServer.Text)) Then
                        MessageBox.Show("You are trying to Connect to 64 Bit Server where Compass Migration is not supported." & vbCrLf & _
                                        "Please provide different SQL Server for Migration.", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        cmbServer.Focus()
                    ElseIf (objClsCommon.IsDatabaseExist(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect, Trim(RestoreDBname.Text))) = True Then
                        MessageBox.Show("Database already exists Please enter new database name", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        RestoreDBname.Focus()
                    ElseIf Not IsAlphaNumeric(RestoreDBname.Text) Then
                        MessageBox.Show("Only alphabets, numbers and underscore are allowed in database name...", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        RestoreDBname.Focus()
                    ElseIf (IsPrivilegedServer(ServerString) = 0) Then
                        MessageBox.Show(MSG_INSUFFICIENT_USER_PRIVILEGE, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        Dim ofrm As New frmlogin
                        frmlogin.accessPath = lblAccessDBPath.Text
                        ofrm.ShowDialog()
                        ' Leaving here happens before the controls are disabled, so nothing needs
                        ' re-enabling, but the flag reset and closing log entry below are skipped.
                        If Not ofrm.Isadmin Then Exit Sub
                        Dim strDatabaseName As String = Trim(RestoreDBname.Text)
                        DisableControlsForMigration()
                        Dim exepath As String
                        ' cacls.exe is taken from the Windows system folder; /T applies to
                        ' subfolders, /E edits rather than replaces the ACL, /C continues past
                        ' errors and /G grants full control.
                        exepath = Environment.GetFolderPath(Environment.SpecialFolder.System) 'the path for cacls.exe
                        exepath = exepath & "\cacls.exe"
                        strAccessDBPath = lblAccessDBPath.Text
                        Dim args As String
                        args = """" & strAccessDBPath & """" & " /T /E /C /G ""NETWORK SERVICE:F"""
                        objClsCommon.LaunchAppAndWait(exepath, args)

                        Dim exepath_migration As String
                        exepath_migration = GetCompass20InstallPath() & "\EXE\AccessToSQLMigration.exe"
                        ' If the migration program is missing, no migration, message or database
                        ' change takes place, and only the controls are re-enabled.
                        If File.Exists(exepath_migration) = True Then
                            If rdoWinAuth.Checked = True Then
                                args = "/server=" & cmbServer.Text & " /user=" & txtUserName.Text & " /password=" & txtPassword.Text & " /database=" & strDatabaseName & " /source=""" & strAccessDBPath & """ /AuthenticationType=WINDOWS"
                            ElseIf rdoSqlAuth.Checked = True Then
                                args = "/server=" & cmbServer.Text & " /user=" & txtUserName.Text & " /password=" & txtPassword.Text & " /database=" & strDatabaseName & " /source=""" & strAccessDBPath & """ /AuthenticationType=SQL"
                            End If
                            objClsCommon.LaunchAppAndWait(exepath_migration, args)

                            ' Yes marks the run as a migration through blnCalledFromMigration and
                            ' makes the new database active; the flag is cleared again near the
                            ' end of this method.
                            If MessageBox.Show("Migration from Access DB to the SQL Server database '" & strDatabaseName & "' is completed. Press Yes to use this database as an active database. ", UTILITY_NAME, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                                blnCalledFromMigration = True
                                MessageBox.Show("Please wait till the new Database is made ready to use...", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                ChangeDatabase(strDatabaseName, Trim(cmbServer.Text))
                                My.Application.Log.WriteEntry(Now.ToString & "  ::  Database changed Successfully", TraceEventType.Information)
                            Else
                                MessageBox.Show("Please wait till the new Database is made ready to use...", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                ' For a No answer, the upgrade scripts run only when the registry
                                ' InstallationType equals DEF_SERVER; other installation types
                                ' just log success.
                                Dim strInstallationType As String = My.Computer.Registry.LocalMachine.OpenSubKey(REGPATH_COMPASSINSTALLATION).GetValue("InstallationType")
                                If strInstallationType = DEF_SERVER Then
                                    If rdoWinAuth.Checked = True Then
                                        ' UpdateDatabase rethrows its errors, so a failed upgrade
                                        ' skips "Done" and lands in the Catch below with a failure
                                        ' message.
                                        UpdateDatabase(cmbServer.Text, txtUserName.Text, txtPassword.Text, DEF_YES, strDatabaseName, False)
                                    Else
                                        UpdateDatabase(cmbServer.Text, txtUserName.Text, txtPassword.Text, DEF_NO, strDatabaseName, False)
                                    End If
                                End If
                                My.Application.Log.WriteEntry(Now.ToString & "  ::  Database updated Successfully", TraceEventType.Information)
                            End If
                            MessageBox.Show("Done !!!", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        EnableControlsForMigration()
                    End If
                End If
            End If
        Catch ex As System.Exception
            My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description & " " & ex.Message, TraceEventType.Error)
            Select Case Err.Number
                ' These two error numbers get a login-related message, with a specific text when
                ' the description says the password must be changed; any other error shows a
                ' generic failure.
                Case -2147467259, -2147217843
                    Dim ErrorMessage As String = String.Empty
                    'Check for the more specific password expire message
                    If Err.Description.Contains("Reason: The password of the account must be changed") Then
                        ErrorMessage = "The password needs to be changed for the User hence login failed. Password can be changed using tools like SQL Server Management Studio. Please try connecting to the Database again after changing the User Password."
                    Else
                        ErrorMessage = objClsCommon.FormatErrorMessage(Err.Description)
                    End If
                    MessageBox.Show(ErrorMessage, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Case Else
                    MessageBox.Show("Migrating Database Failed", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select
            ' Controls disabled for migration are restored here when a step throws, matching the
            ' call on the success path.
            EnableControlsForMigration()
        End Try
        ' Runs on both the success and the error path, so the migration flag is never left set
        ' after this method returns normally.
        blnCalledFromMigration = False
        My.Application.Log.WriteEntry(Now.ToString & "  ::  migration OUT ")
    End Sub
    ''' <summary>
    ''' Validates the server, login and selected database, refuses system and currently active
    ''' databases, then backs the database up and deletes it only if the backup reported success.
    ''' </summary>
    Private Sub DeleteDB(ByRef Databasename As String)
        ' Description   : This function is delete the SQL Database if present on the server
        '
        ' Parameters    : Databasename
        '               
        ' Return Value  : None

        My.Application.Log.WriteEntry(Now.ToString & "  ::  DeleteDB In ")
        Try
            Dim Delflag As Boolean
            Dim retVal As Boolean
            Dim backupFile As String
            Dim DeletedDatabasename As String
            If cmbServer.Text = Nothing Then
                MessageBox.Show("Please select the Server Name", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ElseIf (txtUserName.Text = Nothing And rdoSqlAuth.Checked = True) Then    'if UserName is null
                MessageBox.Show("Please enter the Login ID", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ElseIf cmbDatabase.Text = Nothing Then
                MessageBox.Show("Please enter the DataBase name", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cmbDatabase.Focus()
            ElseIf Trim(cmbDatabase.Text) = Nothing Then
                MessageBox.Show("A database name cannot consist of all whitespace characters", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cmbDatabase.Focus()
            ElseIf (objClsCommon.IsMSDE(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect)) Then
                MessageBox.Show("You are trying to Connect to MSDE where Compass is not supported." & vbCrLf & _
                                "Please provide different SQL Server to proceed.", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                cmbServer.Focus()
            ElseIf (objClsCommon.IsSystemDatabaseName(Trim(cmbDatabase.Text), Trim(cmbServer.Text)) = True) Then
                MessageBox.Show("System database name '" & Trim(cmbDatabase.Text) & "' is not allowed. Please enter valid database name." & vbCrLf, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                RestoreDBname.Focus()
            ElseIf (LabelDB.Text.Equals(Databasename)) And (objClsCommon.GetInstanceName(cmbServer.Text) = objClsCommon.GetInstanceName(LabelServerName.Text)) Then
                MessageBox.Show("The selected database '" & Databasename & "'  is active Compass Database, which can not be deleted. " & vbCrLf & _
                                "Please change the active database to some other database to delete the selected database.", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                cmbDatabase.Focus()
            Else
                Delflag = False
                DeletedDatabasename = Trim(cmbDatabase.Text)
                'Take Database backup before deleting it.
                backupFile = ""
                ' The backup is written under strInstallPath, and BackUpDatabase fills backupFile
                ' with the file's path, which is shown to the user afterwards.
                Delflag = objClsCommon.BackUpDatabase(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect, Trim(cmbDatabase.Text), strInstallPath, backupFile)
                'Backup end
                retVal = False
                ' A failed backup leaves retVal False, so the database is never deleted without a
                ' backup.
                If Delflag = True Then
                    retVal = objClsCommon.DeleteDatabase(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect, Trim(cmbDatabase.Text))
                End If
                ' If the backup or delete step returns False, no message is shown here and the
                ' list is unchanged.
                If retVal = True And Delflag = True Then
                    ' The item is removed by the trimmed name, so an entry with extra spaces
                    ' around it would stay in the list.
                    cmbDatabase.Items.Remove(DeletedDatabasename)
                    MessageBox.Show("Deleted database " & DeletedDatabasename & " successfully." & " Backed up Database File is stored in the following path  " & vbCrLf & backupFile, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' When the last database is removed, the action button is disabled because
                    ' there is nothing left to delete.
                    If cmbDatabase.Items.Count > 0 Then
                        cmbDatabase.SelectedIndex = 0 'Set the 1st item as selected
                    Else
                        btnAction.Enabled = False
                    End If
                End If
            End If
        Catch ex As System.Exception
            My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description & " " & ex.Message, TraceEventType.Error)
            ' Uses the same two error numbers as the migration handler to pick between
            ' login-related and generic failure messages.
            Select Case Err.Number
                Case -2147467259, -2147217843
                    Dim ErrorMessage As String = String.Empty
                    'Check for the more specific password expire message
                    If Err.Description.Contains("Reason: The password of the account must be changed") Then
                        ErrorMessage = "The password needs to be changed for the User hence login failed. Password can be changed using tools like SQL Server Management Studio. Please try connecting to the Database again after changing the User Password."
                    Else
                        ErrorMessage = objClsCommon.FormatErrorMessage(Err.Description)
                    End If
                    MessageBox.Show(ErrorMessage, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Case Else
                    MessageBox.Show("Restoring Database Failed", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select
        End Try
        My.Application.Log.WriteEntry(Now.ToString & "  ::  DeleteDB OUT ")
    End Sub
End Class
