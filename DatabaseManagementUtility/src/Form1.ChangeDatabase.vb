' Handles the form's main action button and the database switch it leads to. btnAction_Click
' refuses to proceed while a Download32 process is running, then dispatches on the checked radio
' button to change the database, run pasted SQL, back up, restore or purge, migrate, or delete.
' For change and execute, cmdChangeDB_Click validates the selection and either runs the pasted
' script through RunPastedSQLScript or, after a compatibility check, calls ChangeDatabase.
' ChangeDatabase proves the connection and writes the new server and database into the DSN,
' Frontshell.ini, the registry and the component library connection. The authentication and
' server-list handlers keep TrustConnect and the credential controls in step, while the shared
' flags blnCalledFromMigration and bSilent decide whether messages are shown.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data
Imports ODBCUtil
Imports SystemUtility
Imports ADODB
Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Management
Imports Microsoft.VisualBasic.Compatibility


Partial Friend Class Form1
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Builds the connection string from the given server and database, using Windows
	''' authentication only when strTrust equals DEF_YES and otherwise the trimmed user and
	''' password. It then executes the whole script in one Execute call and reports the outcome in a
	''' message box.
	''' </summary>
	Private Sub RunPastedSQLScript(ByRef strServer As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrust As String, ByRef strDBName As String, ByVal Execute_Query As Boolean, ByVal strSQLScript As String)
		
		Dim connobj As ADODB.Connection
		
		My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  RunPastedSQLScript In ")
		Dim strConn As String
		Dim strConnMaster As String
		
		If strTrust = DEF_YES Then
			strConn = strProvider & "Server=" & Trim(strServer) & ";Database=" & Trim(strDBName) & ";" & "Trusted_Connection=" & Trim(strTrust) & ";"
			strConnMaster = strProvider & "Server=" & Trim(strServer) & ";" & "Database=master;Trusted_Connection=" & Trim(strTrust) & ";"
		Else
			strConn = strProvider & "Server=" & Trim(strServer) & ";Database=" & Trim(strDBName) & ";" & "Uid=" & Trim(strUser) & ";Pwd=" & Trim(strPass) & ";"
			strConnMaster = strProvider & "Server=" & Trim(strServer) & ";" & "Database=master;Uid=" & Trim(strUser) & ";Pwd=" & Trim(strPass) & ";"
		End If
		
		connobj = New ADODB.Connection
		' Open runs outside the Try, so a connection failure propagates to the caller instead of
		' showing the script error message; from btnAction_Click it lands in that handler's Catch.
		connobj.Open(strConn)
		connobj.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		Try
			' Lets pending window messages be processed before Execute blocks the UI thread.
			Application.DoEvents()
            connobj.Execute(strSQLScript)
			MessageBox.Show("SQL script ran successfully", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
		Catch ex As System.Exception
			' A script failure is logged together with the full script text and then swallowed, so
			' the caller continues as if the call returned normally.
			My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  Error in running query :- " & vbCrLf & strSQLScript & vbCrLf & ex.Message)
			MessageBox.Show("Error in executing sql script on database..." & vbCrLf & ex.Message, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
		End Try
		' Reached after both success and failure, because the Catch does not rethrow.
		connobj.Close()
		connobj = Nothing
		
		
		My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  RunPastedSQLScript Out ")
	End Sub
	''' <summary>
	''' The checked radio button selects the operation. Every path shares the wait cursor and a
	''' Catch that logs and shows any exception the called routine lets escape.
	''' </summary>
	Private Sub btnAction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAction.Click
		My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  btnAction_Click In ")
		
		Dim ispreviousinstance() As Process
		
		Try
			Me.Cursor = Cursors.WaitCursor
			' Cleared on every click, so ChangeDatabase shows its success message unless something
			' later sets the flag again.
			blnCalledFromMigration = False
			
			ispreviousinstance = Nothing
			' GetLength(0) is the number of matching processes, so one or more Download32
			' processes stops the click before any branch runs.
			ispreviousinstance = Process.GetProcessesByName("Download32")
			If ispreviousinstance.GetLength(0) >= 1 Then
				Me.Cursor = Cursors.Default
				MessageBox.Show("Compass 2.0 is found running on this machine.Please close Compass 2.0 and then run this utility.", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
				My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  Compass 2.0 is found running on this machine.Please close Compass 2.0 and then run this utility.")
				Exit Sub
			ElseIf rdoChangeDB.Checked = True Or rdoExecuteSQL.Checked = True Then
				cmdChangeDB_Click(sender, e)
			ElseIf rdoBackUpDB.Checked = True Then
				btnBackUp_Click(sender, e)
			ElseIf rdoRestoreDB.Checked = True Then
				' Under the restore option, rdRestore and rdPurge pick the sub-action; when
				' neither is checked nothing happens.
				If rdRestore.Checked = True Then
					btnRestore_Click(sender, e)
				ElseIf rdPurge.Checked = True Then                    
                    PurgeDB(Backup_fileList.Text)
				End If
			ElseIf rdMigrateAccess.Checked = True Then
                ' Migration starts only on an explicit Yes; any other answer ends the click with
                ' no action.
                If MessageBox.Show("Have you backed up your Access Database? Press Yes to start migration...", UTILITY_NAME, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                    migration(sender, e)
                End If
			ElseIf rdDeleteDB.Checked Then
                DeleteDB(cmbDatabase.Text.Trim)
			End If
			Me.Cursor = Cursors.Default
		Catch ex As Exception
			Me.Cursor = Cursors.Default
			' Inside a Catch the VB Err object is also set from the caught exception, so its
			' number and description are logged next to ex.Message.
			My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  " & VB.Err.Number.ToString & " " & VB.Err.Description & " " & ex.Message, TraceEventType.Error)
			MessageBox.Show(objClsCommon.FormatErrorMessage(ex.Message), UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
		My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  btnAction_Click OUT ")
	End Sub
	''' <summary>
	''' Rejects servers the IsMSDE check flags. It then either runs the pasted script or checks
	''' compatibility before changing the database, using the port-qualified server name for the
	''' checks.
	''' </summary>
	Private Sub cmdChangeDB_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  cmdChangeDB_Click In ")
		blnCalledFromMigration = False
        ' The port-qualified name is used for the MSDE and compatibility checks and the change.
        Dim servername As String = GetServerWithPort()

		' An empty or whitespace-only database name stops here with a prompt, and nothing is
		' checked against the server.
		If Trim(cmbDatabase.Text) <> vbNullString Then
			If objClsCommon.IsMSDE(servername, txtUserName.Text, txtPassword.Text, TrustConnect) = True Then
				MessageBox.Show("You are trying to Connect to MSDE for which Compass is not supported." & vbCrLf & "Please provide different SQL Server to proceed.", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Exit Sub
			Else
				Dim InstallationType As String
				If rdoExecuteSQL.Checked Then
					If txtExecuteSQL.Text <> "" Then
						My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  rdoExecuteSQL.Checked")
						Dim Trust_conn As String
						Trust_conn = DEF_NO
						' Only a DEF_SERVER installation with Windows authentication runs the
						' script trusted. On any other installation type the typed SQL login is
						' used even when Windows authentication is chosen.
						InstallationType = My.Computer.Registry.LocalMachine.OpenSubKey(REGPATH_COMPASSINSTALLATION).GetValue("InstallationType")
						If (InstallationType = DEF_SERVER AndAlso rdoWinAuth.Checked) Then
							Trust_conn = DEF_YES
						End If
						' Unlike the compatibility path, the script runs against cmbServer.Text
						' rather than the port-qualified name.
						RunPastedSQLScript(cmbServer.Text, txtUserName.Text, txtPassword.Text, Trust_conn, Trim(cmbDatabase.Text), False, Trim(txtExecuteSQL.Text))
					Else
						MessageBox.Show("Please paste the SQL scripts to run on the database, in the box provided...", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
						txtExecuteSQL.Focus()
					End If
				Else
					Dim bIsCompatibleDB As Boolean = False
					' Compatibility is judged with rdoWinAuth.Checked rather than TrustConnect;
					' Authentication_click sets both together.
					bIsCompatibleDB = IsCompatibleDatabase(servername, Trim(cmbDatabase.Text), Trim(txtUserName.Text), Trim(txtPassword.Text), rdoWinAuth.Checked)
					If bIsCompatibleDB = True Then
						ChangeDatabase(Trim(cmbDatabase.Text), servername)
					Else
						Dim missingtables As String
						' The list from GetMissingTables is appended below the error text.
						missingtables = GetMissingTables()
						MessageBox.Show("Selected Database is not Valid Compass Database.Please Select another database." & Environment.NewLine & missingtables, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
					End If
				End If
			End If
		Else
			MessageBox.Show("Please Select database.", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If
		My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  cmdChangeDB_Click Out")
	End Sub
	''' <summary>
	''' Switches the client configuration to Databasename on strServerPortNum. After the privilege
	''' check it opens the database to prove the connection, then updates the DSN, Frontshell.ini,
	''' the registry password, the component library connection and the SQLEdition ini entry, and on
	''' server installations calls UpdateDatabase.
	''' </summary>
	Private Sub ChangeDatabase(ByRef Databasename As String, ByVal strServerPortNum As String)
		Dim connObj As ADODB.Connection
        Dim connstr As String
        Dim strConnstring As String
        Dim inifile As SystemUtility.clsIniFile
        Dim strWindowsPath As String 'This variable stores the Windows folder path
        Dim strFrontshellinipath As String 'Stores the frontshell.ini path
        Dim ICont As Integer 'To fetch the frontshell.ini path
        Dim servername As String
        Dim ServerPort As String
        Dim ret As Long 'To write commserver address and Database Connection info in the Frotshell.ini file
        Dim strDBConnection As String
        Dim passwordKey As Microsoft.Win32.RegistryKey
        Dim strEncodedPwd As String
        Dim strInstallationType As String
        Dim strdbkeypath As String
        Dim registrytext As String
        Dim strErrMessage As String

        ' From here any runtime error, including one raised inside a called helper, jumps to
        ' ErrHnd.
        On Error GoTo ErrHnd
        My.Application.Log.WriteEntry(String.Concat(Now.ToString(), "  ::  ChangeDatabase In "))

        'Get the Windows folder path
        strWindowsPath = Environment.GetEnvironmentVariable("windir")
        Me.Cursor = Cursors.WaitCursor
        Dim ispreviousinstance() As Process
        ispreviousinstance = Nothing
        ' Repeated here so the check holds whichever caller reaches ChangeDatabase.
        ispreviousinstance = Process.GetProcessesByName("Download32")
        If ispreviousinstance.GetLength(0) >= 1 Then
            MessageBox.Show("Compass 2.0 is found running on this machine.Please close Compass 2.0 and then run this utility.", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            My.Application.Log.WriteEntry(String.Concat(Now.ToString(), "  ::  Compass 2.0 is found running on this machine.Please close Compass 2.0 and then run this utility."))
        Else
            inifile = New SystemUtility.clsIniFileClass
            connObj = New ADODB.Connection
            Dim bwinauth As Boolean
            bwinauth = False

            If rdoWinAuth.Checked = True Then
                connObj.ConnectionString = strProvider & "Server=" & Trim(strServerPortNum) & ";Database=" & Databasename & ";Trusted_Connection=Yes;"
                connstr = connObj.ConnectionString
            Else
                connObj.ConnectionString = strProvider & "Server=" & Trim(strServerPortNum) & ";Database=" & Databasename & ";Uid=" & Trim(txtUserName.Text) & ";Pwd=" & Trim(txtPassword.Text) & ";"
                ' connstr is the copy used for logging; for SQL logins the password is replaced by
                ' asterisks, while ConnectionString keeps the real one.
                connstr = strProvider & "Server=" & Trim(strServerPortNum) & ";Database=" & Databasename & ";Uid=" & Trim(txtUserName.Text) & ";" & "Pwd=*********;" 
            End If
            My.Application.Log.WriteEntry(String.Concat(Now.ToString(), "  ::  ChangeDatabase In :: connObj.ConnectionString =  ", connstr))

            ' Check if user has enough privilege on New DB
            My.Application.Log.WriteEntry(String.Concat(Now.ToString(), "  ::  Checking whether User has privilege to change DB. Min req is db_writer and db_reader on that DB"))

            ' If IsPrivilegedClient declines, only the privilege message is shown and no setting
            ' changes.
            If IsPrivilegedClient(connObj.ConnectionString, Databasename) Then
                connObj.Open()
                ' The writes below happen only when Open left the connection open; a failed Open
                ' raises into ErrHnd instead.
                If connObj.State = ADODB.ObjectStateEnum.adStateOpen Then
                    ' The DSN gets the same port-qualified server that was just used to open the
                    ' connection.
                    Call SetDSNDetails(strDSN, DEF_SERVER, Trim(strServerPortNum))								'Set Server Name
                    Call SetDSNDetails(strDSN, "Database", Databasename)										'Set DatabaseName
                    Call SetDSNDetails(strDSN, "Description", strDriverType)									'Set Descriptoin
                    Call SetDSNDetails(strDSN, "Driver", strDriverPath)										'Set Driver Path
                    Call SetDSNDetails(strDSN, "LastUser", Trim(txtUserName.Text))								'Set Last user name
                    If rdoWinAuth.Checked = True Then
                        strConnstring = strProvider & "Server=" & Trim(strServerPortNum) & ";Database=" & Databasename & ";Trusted_Connection=Yes;Connect Timeout=30;"
                        Call SetDSNDetails(strDSN, "Trusted_Connection", DEF_YES)
                    Else
                        strConnstring = strProvider & "Server=" & Trim(strServerPortNum) & ";Database=" & Databasename & ";UID=" & Trim(txtUserName.Text) & ";PWD=" & Trim(txtPassword.Text) & ";Connect Timeout=30;"
                        Call SetDSNDetails(strDSN, "Trusted_Connection", DEF_NO)
                    End If
                    ' Update commserver address and Databse connection info Collectively in Frontshell.ini
                    strFrontshellinipath = String.Concat(strWindowsPath, "\Frontshell.ini")
                    ' Frontshell.ini is looked for in the Windows directory. Neither ini entry is
                    ' written when that file is absent.
                    If File.Exists(strFrontshellinipath) = True Then
                        servername = Trim(cmbServer.Text)
                        If Not chkLocal.Checked Then
                            ' Comm Server Address drops any instance name: for HOST\INST, InStr
                            ' gives 5 and Left keeps HOST. A name with no backslash is used whole,
                            ' and a checked chkLocal forces 127.0.0.1.
                            ICont = InStr(strServerPortNum, "\")
                            If ICont = 0 Then
                                ServerPort = strServerPortNum
                            Else
                                ServerPort = VB.Left(strServerPortNum, ICont - 1)
                            End If
                        Else
                            ServerPort = "127.0.0.1"
                        End If
                        ret = WritePrivateProfileString("SETTINGS", "Comm Server Address", ServerPort, strFrontshellinipath)
                        ' Prepare and update Databse connection info Collectively in Frontshell.ini
                        If rdoWinAuth.Checked = True Then
                            ' Braces quote the server value, so characters such as commas in the
                            ' port-qualified name stay part of it.
                            strDBConnection = strProvider & "server={" & strServerPortNum + "};Trusted_Connection=yes;database=" & Databasename
                        Else
                            ' The ini entry names the typed login. The password is not put in the
                            ' ini; it goes encoded to the registry below.
                            strDBConnection = strProvider & "server={" & strServerPortNum + "};Trusted_Connection=no;uid=" & Trim(txtUserName.Text) & ";database=" & Databasename

                            ' update password in its registry as it changes during every system format (system refresh)
                            passwordKey = My.Computer.Registry.LocalMachine.CreateSubKey(REGPATH_FLEX_PASSWORD)
                            ' CreateSubKey opens the key or creates it if absent; the encoded
                            ' password is stored as an ExpandString value.
                            strEncodedPwd = EncodeSQLPwd(Trim(txtPassword.Text))
                            passwordKey.SetValue("avark", strEncodedPwd, Microsoft.Win32.RegistryValueKind.ExpandString)
                            passwordKey.Close()

                        End If
                        ret = WritePrivateProfileString("SETTINGS", "Database Connection", strDBConnection, strFrontshellinipath)
                    End If
                    registrytext = String.Empty
                    ' connection string to write in cmponent library
                    If rdoWinAuth.Checked Then
                        ' Unlike the DSN and the ini, this string uses cmbServer.Text without the
                        ' port qualification.
                        registrytext = "DSN=" + strDSN + ";DATABASE=" + Databasename.Trim + ";SERVER=" + cmbServer.Text.Trim + ";Trusted_Connection=YES;"
                    Else
                        registrytext = "DSN=" + strDSN + ";UID=" + txtUserName.Text.Trim + ";PWD=" + txtPassword.Text.Trim + ";DATABASE=" + Databasename.Trim + ";SERVER=" + cmbServer.Text.Trim + ";"
                    End If
                    Dim objOdbcutil As ODBCUtil.ODBCUtil
                    objOdbcutil = New ODBCUtil.ODBCUtil
                    ' ODBCUtil.WriteConnection receives the Database folder under the install path
                    ' together with the string built above.
                    objOdbcutil.WriteConnection(GetCompass20InstallPath() & "\Database", registrytext)

                    Dim strEdition As String
                    strEdition = objClsCommon.GetSQLEdition(Trim(strServerPortNum), Trim(txtUserName.Text), Trim(txtPassword.Text), TrustConnect, False, False)
                    ' SQLEdition is written only when an edition came back; an empty result leaves
                    ' the earlier ini value in place.
                    If strEdition <> vbNullString Then inifile.ini_write("database", "SQLEdition", strEdition)

                    strdbkeypath = String.Concat(GetCompass20InstallPath(), "\Cache\odbc.con")
                    ' The cached odbc.con under the install's Cache folder is removed after the
                    ' new connection has been written.
                    If File.Exists(strdbkeypath) = True Then File.Delete(strdbkeypath)

                    'In case of windows 2003 server TCPSETUP Does not update ODBC DSN, after clicking OK button, Hence added below line.
                    If Environment.OSVersion.Version.Major < 6 Then objClsCommon.LaunchAppAndWait("ODBC20.EXE", registrytext)


                    strInstallationType = My.Computer.Registry.LocalMachine.OpenSubKey(REGPATH_COMPASSINSTALLATION).GetValue("InstallationType")
                    ' Only DEF_SERVER installations call UpdateDatabase, passing DEF_YES or DEF_NO
                    ' to match the chosen authentication.
                    If strInstallationType = DEF_SERVER Then
                        If rdoWinAuth.Checked Then
                            UpdateDatabase(strServerPortNum, txtUserName.Text, txtPassword.Text, DEF_YES, Databasename, False)
                        Else
                            UpdateDatabase(strServerPortNum, txtUserName.Text, txtPassword.Text, DEF_NO, Databasename, False)
                        End If
                    End If

                    ' When blnCalledFromMigration is True, only the success box is skipped; the
                    ' log entry and label updates still run.
                    If Not blnCalledFromMigration Then
                        MessageBox.Show("Database changed successfully", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    My.Application.Log.WriteEntry(String.Concat(Now.ToString(), "  ::  Database updated Successfully"), TraceEventType.Information)
                    ' The status labels show cmbServer.Text, not the port-qualified name.
                    LabelServerName.Text = Trim(cmbServer.Text)
                    LabelUserName.Text = Trim(txtUserName.Text)
                    LabelDB.Text = Databasename
                    connObj.Close()
                End If
            Else
                MessageBox.Show(MSG_INSUFFICIENT_USER_PRIVILEGE, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                My.Application.Log.WriteEntry(String.Concat(Now.ToString(), "  ::  Current Server User is not having enough privilege to change DB"))
            End If
            My.Application.Log.WriteEntry(String.Concat(Now.ToString(), "  ::  ChangeDatabase OUT "))
        End If
' Common exit for success and for handled errors. It releases the ini object and restores the
' cursor on every path that reaches it.
L0:
        If Not inifile Is Nothing Then inifile = Nothing
        Me.Cursor = Cursors.Default
        Exit Sub
ErrHnd:
        My.Application.Log.WriteEntry(String.Concat(VB.Now.ToString(), "  ::  ", Err.Number.ToString(), " ", Err.Description), TraceEventType.Error)
        ' Error numbers choose the response. 727 resumes at the statement after the failing one,
        ' and the two listed numbers show a connection message. Anything else is re-raised unless
        ' bSilent is set.
        Select Case Err.Number
            'Invalid call to progressbar
            Case 727
                Resume Next
            Case -2147467259, -2147217843
                strErrMessage = String.Empty
                ' A login that failed because the password must be changed gets a fixed
                ' explanation; other failures go through FormatErrorMessage.
                If Err.Description.Contains("Reason: The password of the account must be changed") = True Then
                    strErrMessage = "The password needs to be changed for the User hence login failed. Password can be changed using tools like SQL Server Management Studio. Please try connecting to the Database again after changing the User Password."
                Else
                    strErrMessage = objClsCommon.FormatErrorMessage(Err.Description)
                End If
                ' With bSilent set the error is only logged, and the method still leaves through
                ' L0.
                If Not bSilent Then MessageBox.Show(strErrMessage, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                GoTo L0
            Case Else
                ' Err.Raise inside the handler leaves the method without passing through L0, so
                ' the wait cursor stays until a caller resets it, as btnAction_Click's Catch does.
                If Not bSilent Then Err.Raise(Err.Number, Err.Source, Err.Description)
        End Select
        GoTo L0
    End Sub
    ''' <summary>
    ''' Shared by both authentication radio buttons. It clears the credentials, sets TrustConnect to
    ''' DEF_YES or DEF_NO, and enables the user and password fields only for SQL authentication.
    ''' </summary>
    Private Sub Authentication_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoSqlAuth.Click, rdoWinAuth.Click
        My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  Authentication_click In ")
        txtUserName.Clear()
        txtPassword.Clear()
        If rdoWinAuth.Checked = True Then
            TrustConnect = DEF_YES
            txtUserName.Enabled = False
            txtPassword.Enabled = False
            _lblUserName_0.Enabled = False
            lblPassword.Enabled = False
        ElseIf rdoSqlAuth.Checked = True Then
            TrustConnect = DEF_NO
            txtUserName.Enabled = True
            txtPassword.Enabled = True
            _lblUserName_0.Enabled = True
            lblPassword.Enabled = True
            txtUserName.Focus()
        End If
        My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  Authentication_click OUT ")
    End Sub

  ''' <summary>
  ''' Runs existservercheck after every key release in the server box, so typed names are checked as
  ''' they are entered.
  ''' </summary>
  Private Sub cmbServer_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbServer.KeyUp
    existservercheck()
  End Sub

  ''' <summary>
  ''' In attach mode, a new server selection clears the file and name boxes and looks up the
  ''' instance path for that server. In every mode the server check runs and the credential controls
  ''' follow the authentication choice.
  ''' </summary>
  Private Sub cmbServer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbServer.SelectedIndexChanged
    My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  cmbServer_SelectedIndexChanged In ")

    If rdAttachDB.Checked Then
      txtMdfFilePath.Clear()
      txtLdfFilePath.Clear()
      txtDbName.Clear()
      strServName = Convert.ToString(cmbServer.SelectedItem)
      ' Convert.ToString turns a missing selection into an empty string. The error is then shown,
      ' or only logged when bSilent is set, and the path lookup is skipped.
      If strServName.Length = 0 Then
        If Not bSilent Then
          MessageBox.Show("Unable to fetch SQL Server and instance")
        Else
          My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  cmbServer_SelectedIndexChanged : Unable to fetch SQL Server and instance ")
        End If
      Else
        getSQLSerInstancePath()
      End If
    End If
    existservercheck()
    If rdoSqlAuth.Checked = True Then
      txtUserName.Focus()
    Else
      ' Under Windows authentication the credential controls are disabled again, matching
      ' Authentication_click.
      txtUserName.Enabled = False
      txtPassword.Enabled = False
      _lblUserName_0.Enabled = False
      lblPassword.Enabled = False
    End If
    My.Application.Log.WriteEntry(VB.Now.ToString & "  ::  cmbServer_SelectedIndexChanged Out ")
  End Sub

End Class
