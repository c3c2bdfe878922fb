' Runs the startup and Connect handling of a SQL Server database utility form. On load it reads
' log and installation settings from the registry and loads the stored ODBC connection string into
' shared fields. When command-line switches are given, it folds /server, /database, /userid, /pwd
' and /winauth values into those fields, rewrites the stored string, and may run an encrypt,
' decrypt or DSN-only action before ending the process. Two ODBC queries decide whether a migrate
' option is hidden and whether the form closes, and non-administrators on a server installation
' lose every option but Change Database. Shared fields such as strServer, strDatabase, strUser,
' strPass, TrustConnect and strDSN carry state between InitDatabaseDetailsFromConnString,
' ParseArgument, UpdateConnetionString and InitCurrentStatus.
Option Strict Off
Option Explicit On

Imports ADODB
Imports SystemUtility
Imports System.IO
Imports System
Imports System.Xml
Imports System.Security.Principal
Imports System.Diagnostics.EventLog
Imports System.Data
Imports System.Data.Odbc
Imports System.Environment

Partial Friend Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the shared strServerPort and returns whether the server entry is usable. The port box
    ''' is checked only in Change Database mode: a numeric 4 or 5 character port gives
    ''' "server,port", so server "SQL1" and port "1433" yield "SQL1,1433". A blank port gives the
    ''' server alone. Anything else, such as "12" or "abc", shows an error, clears and focuses the
    ''' port box and returns False. In every other mode the port box is ignored.
    ''' </summary>
    Private Function SetServerWithPort() As Boolean

        SetServerWithPort = False
        My.Application.Log.WriteEntry(Now.ToString & "  ::  SetServerWithPort In ")
        Dim strPortNo As String

        strPortNo = Trim(txtPortNo.Text)
        If rdoChangeDB.Checked Then
            If IsNumeric(strPortNo) And (strPortNo.Length = 4 Or strPortNo.Length = 5) Then
                strServerPort = cmbServer.Text & "," & txtPortNo.Text
                SetServerWithPort = True
            ElseIf strPortNo = "" Then
                'blank is allowed
                strServerPort = cmbServer.Text
                SetServerWithPort = True
            Else
                'Non Numeric
                MessageBox.Show("Only 4 or 5 digit number is allowed for Port Number...", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtPortNo.Clear()
                txtPortNo.Focus()
                SetServerWithPort = False
            End If
        Else
            strServerPort = cmbServer.Text
            SetServerWithPort = True
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  SetServerWithPort Out ")
    End Function

    ''' <summary>
    ''' Steps run in a fixed order: server and port validation, then connection string, MSDE check,
    ''' login ID check for SQL authentication, login validation, privilege check, and finally the
    ''' database list load that enables the action button.
    ''' </summary>
    Private Sub cmdConnect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConnect.Click
        Dim strConnectionString As String
        Dim strServName As String
        Dim bllret As Boolean

        My.Application.Log.WriteEntry(Now.ToString & "  ::  cmdConnect_Click In ")

        Try
            strConnectionString = ""
            strServName = ""

            ' On a rejected port the database combo is cleared and disabled, so no list from an
            ' earlier server stays selectable.
            If SetServerWithPort() Then
                ' GetServerWithPort is called only after SetServerWithPort has succeeded. Its
                ' result is the server name used by every later check in this handler.
                strServName = GetServerWithPort()
                strConnectionString = objClsCommon.GetConnectionString(strServName, txtUserName.Text, txtPassword.Text, TrustConnect)
            Else
                cmbDatabase.Items.Clear()
                cmbDatabase.Enabled = False
                Exit Sub
            End If

            ' VB's And does not short-circuit, so IsMSDE is still called when Backup is selected.
            ' Only its result is ignored in that mode.
            If Not rdoBackUpDB.Checked And objClsCommon.IsMSDE(strServName, txtUserName.Text, txtPassword.Text, TrustConnect) Then
                ' If MSDE
                MessageBox.Show("You are trying to Connect to MSDE for which Compass is not supported." & vbCrLf & "Please provide different SQL Server to proceed.", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf Not rdoWinAuth.Checked And Trim(txtUserName.Text) = Nothing Then
                'If not windows then check for loginid
                MessageBox.Show("Please enter Login ID", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' SQL authentication needs a login ID. With Windows authentication the user name
                ' box may stay empty.
                txtUserName.Focus()
            Else
                'retrieve the database list that the user have got permission for
                bllret = objClsCommon.isValidLogin(strServName, txtUserName.Text, txtPassword.Text, TrustConnect)

                ' When isValidLogin returns False, this handler shows nothing further.
                If bllret = True Then

                    ' The privilege test applies only outside Change Database mode. It receives
                    ' the full connection string built above, not just the server name.
                    If Not rdoChangeDB.Checked And IsPrivilegedServer(strConnectionString) = False Then
                        cmbDatabase.Items.Clear()
                        MessageBox.Show(MSG_INSUFFICIENT_USER_PRIVILEGE, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        'Fetch the database list
                        If LoadDataBaseList() Then
                            ' The action button is enabled only when LoadDataBaseList added at
                            ' least one database name.
                            btnAction.Enabled = True
                            cmbDatabase.Enabled = True

                        Else
                            btnAction.Enabled = False
                        End If
                    End If
                End If
            End If

        Catch eX As Exception
            ' Inside a Catch block, Err.Number and Err.Description are filled from the caught
            ' exception, so both the Err values and the exception message are logged.
            My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description & " " & eX.Message, TraceEventType.Error)
            MessageBox.Show(objClsCommon.FormatErrorMessage(eX.Message), UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        My.Application.Log.WriteEntry(Now.ToString & "  ::  cmdConnect_Click OUT ")

    End Sub

    ''' <summary>
    ''' Returns True only when two checks pass. The CompassXML column from the first DealerFeatures
    ''' row must parse as XML whose named Dealer entry has EnableDealer exactly "True", and the
    ''' company_active flag for a fixed company_id must be "1". If the dealer entry is absent, a
    ''' message box appears and enableDealer stays empty, so the result is False.
    ''' </summary>
    Private Function IsTemplatedEvdario() As Boolean
        Dim conn As OdbcConnection
        conn = New OdbcConnection("DSN=Fixed2k")
        conn.Open()
        Dim cmd As OdbcCommand = conn.CreateCommand()
        cmd.CommandText = "SELECT CompassXML FROM DealerFeatures"
        Dim reader As OdbcDataReader = cmd.ExecuteReader()
        ' Only the first row's first column is used.
        reader.Read()
        Dim xmlData As String = reader.GetString(0)
        conn.Close()
        reader.Close()
        Dim compassXMLDoc As New XmlDocument
        compassXMLDoc.LoadXml(xmlData)

        Dim dealersNode, evdarioNode As XmlNode

        dealersNode = compassXMLDoc.SelectSingleNode("Compass/Dealers")
        ' The XPath attribute match is case-sensitive, so the Name value must match exactly.
        evdarioNode = dealersNode.SelectSingleNode("Dealer[@Name='Evdario']")
        Dim enableDealer As String = String.Empty
        If Not evdarioNode Is Nothing Then
            enableDealer = evdarioNode.Attributes("EnableDealer").Value
        Else
            MessageBox.Show("Dealer Not Found. DealerName=Evdario", "DealerNotFound", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        Dim isCompanyActive As String
        ' A second connection is opened for the company flag. It runs the same query as
        ' IsEvdarioActive.
        conn = New OdbcConnection("DSN=Fixed2k")
        conn.Open()
        cmd = conn.CreateCommand()
        cmd.CommandText = "SELECT company_active FROM Companies where company_id=105"
        reader = cmd.ExecuteReader()
        reader.Read()
        isCompanyActive = reader.GetString(0)
        conn.Close()
        reader.Close()

        IsTemplatedEvdario = False
        ' Both comparisons are ordinal string comparisons, so an EnableDealer value of "true" does
        ' not count.
        If isCompanyActive = "1" AndAlso enableDealer = "True" Then
            IsTemplatedEvdario = True
        End If

    End Function
    'Check whether Evdario is active (company_active Flag in companies db) 
    Private Function IsEvdarioActive() As Boolean
        ' The flag is read with GetString(0), so the column must come back as text. "1" gives
        ' True; "0" or any other text gives False.
        Dim conn As OdbcConnection
        Dim cmd As OdbcCommand
        Dim isCompanyActive As String
        conn = New OdbcConnection("DSN=Fixed2k")
        conn.Open()
        cmd = conn.CreateCommand()
        cmd.CommandText = "SELECT company_active FROM Companies where company_id=105"
        Dim reader As OdbcDataReader = cmd.ExecuteReader()
        reader.Read()
        isCompanyActive = reader.GetString(0)
        conn.Close()
        reader.Close()

        ' company_active is compared as the string "1".
        If isCompanyActive = "1" Then
            IsEvdarioActive = True
        Else
            IsEvdarioActive = False
        End If

    End Function


    ''' <summary>
    ''' Startup order matters here. The log location and installation type are read first, then any
    ''' command-line switches are applied to the stored connection. After that come the two company
    ''' checks, InitCurrentStatus, and the client/administrator restrictions.
    ''' </summary>
    Private Sub Form1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Any runtime error jumps to LError. That path logs the error and rethrows it unless the
        ' run is silent or an encrypt, decrypt or DSN action. LExit then ends the process in those
        ' two cases.
        On Error GoTo LError
        Dim bllEncryptDecrypt As Boolean = False
        Dim bool64BitOs As Boolean = False

        objClsCommon = New ClsCommon
        strProvider = objClsCommon.GetDriverConnectionString()
        bool64BitOs = Is64BitOperatingSystem()
        ' The driver path and type fetched here are written into the DSN entry only by the
        ' /Encrypt and /DSN actions.
        objClsCommon.GetDriverDetails(bool64BitOs, strDriverPath, strDriverType)
        My.Application.Log.WriteEntry(Now.ToString & "  ::  Form1_Load In ")

        Dim objUser As WindowsIdentity
        Dim objPrincipal As WindowsPrincipal
        objUser = WindowsIdentity.GetCurrent
        objPrincipal = New WindowsPrincipal(objUser)

        Dim CmdArgs() As String
        Dim iLen As Integer
        Dim strPath As String
        Dim strConnectionString As String

        Dim iCntbk As Integer
        Dim bllParam As Boolean

        CmdArgs = GetCommandLineArgs() 'Recieving the command line arguments in an array 
        iLen = CmdArgs.Length 'Getting the length of the array 
        ' bInit makes CheckSilentInstall run once. InitCurrentStatus repeats the same guard, so
        ' whichever runs first does the check.
        If bInit = False Then
            ' Check for silent installation 
            CheckSilentInstall()
            bInit = True
        End If

        ' OpenSubKey returns Nothing when the key itself is absent, and calling GetValue on it
        ' then raises, which sends control to LError. A missing LogPath value only leaves the log
        ' at its default location.
        strPath = My.Computer.Registry.LocalMachine.OpenSubKey(REGPATH_LOG).GetValue("LogPath")

        If strPath = Nothing Then
            If Not bSilent Then
                MessageBox.Show("Log file registry path not found", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            My.Application.Log.WriteEntry(Now.ToString & "  ::  Log file registry path not found", TraceEventType.Error)

        Else
            My.Application.Log.DefaultFileLogWriter.CustomLocation = strPath
        End If
        Dim strInstallationType As String
        strInstallationType = My.Computer.Registry.LocalMachine.OpenSubKey(REGPATH_COMPASSINSTALLATION).GetValue("InstallationType")
        strCompassPath = GetCompass20InstallPath()

        ' Element 0 of GetCommandLineArgs is the program path, so switches exist only when there
        ' are more than one element. That is why the loop starts at index 1.
        If iLen > 1 Then
            ' Retrieve Server, Database Name, User ID, and Password
            bllParam = False
            chkLocal.Checked = False
            ' Stored values are loaded first, so a switch that is not given keeps its stored
            ' value. Passing only /server=SQL2 changes the server and keeps the database, user and
            ' password.
            InitDatabaseDetailsFromConnString()
            ' ParseArgument takes iCntbk ByRef and may advance it past the value tokens it
            ' consumed. The loop then resumes after them.
            For iCntbk = 1 To iLen - 1
                ' Matching is a lowercase prefix test, so "/Database=X" matches, and so would any
                ' token that merely begins with "/database".
                If Strings.LCase(CmdArgs(iCntbk)).StartsWith("/database") Then
                    If ParseArgument(CmdArgs, iCntbk, strDatabase) Then bllParam = True
                ElseIf Strings.LCase(CmdArgs(iCntbk)).StartsWith("/server") Then
                    If ParseArgument(CmdArgs, iCntbk, strServer) Then bllParam = True
                ElseIf Strings.LCase(CmdArgs(iCntbk)).StartsWith("/userid") Then
                    If ParseArgument(CmdArgs, iCntbk, strUser) Then bllParam = True
                ElseIf Strings.LCase(CmdArgs(iCntbk)).StartsWith("/pwd") Then
                    If ParseArgument(CmdArgs, iCntbk, strPass) Then bllParam = True
                ElseIf Strings.LCase(CmdArgs(iCntbk)).StartsWith("/winauth") Then
                    ' Any value other than "yes", in any case, becomes DEF_NO. For example,
                    ' "/winauth=YES" gives DEF_YES and "/winauth=true" gives DEF_NO.
                    If ParseArgument(CmdArgs, iCntbk, TrustConnect) Then
                        If (Strings.LCase(TrustConnect) = "yes") Then
                            TrustConnect = DEF_YES
                        Else
                            TrustConnect = DEF_NO
                        End If
                        bllParam = True
                    End If
                End If
            Next iCntbk
            ' bllParam is True when at least one switch parsed successfully. Only then are the
            ' controls refreshed and the database changed.
            If bllParam Then
                'Assign the database related values to controls and also to the variables which stores
                cmbServer.Text = strServer
                txtDbName.Text = strDatabase
                txtUserName.Text = strUser
                txtPassword.Text = strPass

                If TrustConnect = DEF_YES Then
                    rdoSqlAuth.Checked = False
                    rdoWinAuth.Checked = True
                Else
                    rdoSqlAuth.Checked = True
                    rdoWinAuth.Checked = False
                End If

                ' Change the current selected database to the one user has selected
                ChangeDatabase()
            End If

            'If Silent installation, end application - Do it here so we can troubleshoot Command Line Argument
            If bSilentInstall Then
                End
            End If


            'Generating the connection string

            strConnectionString = UpdateConnetionString()
            ' Unlike the switches above, these are exact, case-sensitive whole-token matches, so
            ' "/encrypt" is not recognised. Only the first of /Encrypt, /Decrypt and /DSN that is
            ' present runs.
            If Array.IndexOf(CmdArgs, "/Encrypt") >= 0 Then
                bllEncryptDecrypt = True
                ' Passwords are encrypted only on a server installation. The DSN description and
                ' driver are written in either case.
                If strInstallationType = DEF_SERVER Then
                    EncryptDecryptUserPasswords(strConnectionString, True)
                End If
                SetDSNDetails(strDSN, "Description", strDriverType)
                SetDSNDetails(strDSN, "Driver", strDriverPath)
            ElseIf Array.IndexOf(CmdArgs, "/Decrypt") >= 0 Then
                bllEncryptDecrypt = True
                EncryptDecryptUserPasswords(strConnectionString, False)
            ElseIf Array.IndexOf(CmdArgs, "/DSN") >= 0 Then
                ' Create DSN entry
                bllEncryptDecrypt = True
                SetDSNDetails(strDSN, "Description", strDriverType)
                SetDSNDetails(strDSN, "Driver", strDriverPath)
            End If
            ' After any of the three actions, the connection string is written again and End
            ' terminates the process without showing the form.
            If bllEncryptDecrypt Then
                strConnectionString = UpdateConnetionString()
                End
            End If
        End If

        ' Both company checks run on every start, not just when switches are given.
        If IsEvdarioActive() Then
            rdMigrateAccess.Visible = False
        End If

        ' Me.Close does not leave this handler, so the remaining setup below still runs before the
        ' form closes.
        If IsTemplatedEvdario() Then
            Dim msg As String
            msg = "Template Version of Compass is installed on this machine."
            msg += System.Environment.NewLine
            msg += " Please note that you cannot launch the DBMU Utility on this machine."

            If Not bSilent Then
                MessageBox.Show(msg, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                My.Application.Log.WriteEntry(Now.ToString & "  ::  " & msg)
            End If
            Me.Close()
        End If

        rdoSecure.Visible = False

        ' InitCurrentStatus reloads details from the file that UpdateConnetionString may just have
        ' rewritten. The labels therefore show the stored values.
        InitCurrentStatus()

        ' Demotion to client changes only the local strInstallationType. The registry value is
        ' left as it is.
        If strInstallationType = DEF_SERVER Then
            If Not objPrincipal.IsInRole(WindowsBuiltInRole.Administrator) Then
                strInstallationType = DEF_CLIENT
                lblClientInstalln.Text = "Options other than ""Change Database"" are available for Administrators only."
            End If
        End If

        ' Client mode disables every operation except Change Database and shows the explanatory
        ' label.
        If strInstallationType = DEF_CLIENT Then

            rdoRestoreDB.Enabled = False
            rdoBackUpDB.Enabled = False
            rdMigrateAccess.Enabled = False
            rdDeleteDB.Enabled = False
            rdoExecuteSQL.Enabled = False
            rdAttachDB.Enabled = False
            lblClientInstalln.Visible = True
            rdoSecure.Enabled = False

        End If

        Dim strPath1 As String
        strPath1 = My.Computer.Registry.LocalMachine.OpenSubKey(REGPATH_INSTALLEDPATH).GetValue("InstallPath")
        Dim strWinPath As String = System.Environment.GetEnvironmentVariable("windir")
        ' The install path is the parent of the Windows folder plus a fixed folder name. For
        ' example, windir "C:\Windows" gives "C:\" followed by that folder.
        strInstallPath = strWinPath.Substring(0, strWinPath.LastIndexOf("\"))
        strInstallPath = strInstallPath & "\CompassDataBase"

        My.Application.Log.WriteEntry(Now.ToString & "  ::  Form1_Load OUT ")

LExit:
        ' Silent runs and encrypt, decrypt or DSN runs end the process here, whether or not an
        ' error occurred.
        If bSilent Or bllEncryptDecrypt Then End
        Exit Sub

LError:
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description, TraceEventType.Error)
        ' Err.Raise passes the error on to the caller of the Load handler, but only for
        ' interactive runs without an action switch.
        If Not bSilent And Not bllEncryptDecrypt Then Err.Raise(Err.Number, Err.Source)
        GoTo LExit

    End Sub

    ' Connection string to be updated in DSN is generated by this function
    Private Function UpdateConnetionString() As String
        ' Builds a DSN connection string from the shared fields and writes it through ODBCUtil to
        ' the Database file under the install path. Trusted mode omits UID and PWD; with DSN "D",
        ' database "X" and server "S" it gives
        ' "DSN=D;DATABASE=X;SERVER=S;Trusted_Connection=YES;". On an error it logs and returns
        ' Nothing.
        Dim strConnectionString As String

        On Error GoTo LError
        strConnectionString = String.Empty
        If TrustConnect = DEF_YES Then
            strConnectionString = "DSN=" & strDSN & ";DATABASE=" & strDatabase & ";SERVER=" & strServer & ";Trusted_Connection=YES;"
        Else
            strConnectionString = "DSN=" & strDSN & ";UID=" & strUser & ";PWD=" & strPass & ";DATABASE=" & strDatabase & ";SERVER=" & strServer & ";"
        End If

        ' The DSN entry in ODBC list gets updated automatically when the connection string which is stored in file gets changed
        Dim objODBCutility As New ODBCUtil.ODBCUtil
        objODBCutility.WriteConnection(GetCompass20InstallPath() & "\Database", strConnectionString)
        UpdateConnetionString = strConnectionString

LExit:
        Exit Function

LError:
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description, TraceEventType.Error)
        GoTo LExit
    End Function

    ' Parse arguments and fetch the values
    Private Function ParseArgument(ByVal strParam() As String, ByRef iCurPos As Integer, ByRef strDBParam As String) As Boolean
        On Error GoTo LError
        Dim strArg As String
        Dim iLen As Integer
        Dim iPos As Integer
        iLen = strParam.Length()
        strArg = ""
        ParseArgument = True

        ' Switches begin with "/", so an "=" inside the token is always found at a position
        ' greater than 0.
        iPos = strParam(iCurPos).IndexOf("=")
        If iPos > 0 Then
            If (iPos + 1) < strParam(iCurPos).Length Then
                ' Mid is 1-based, so iPos + 2 starts just after the "=". For "/server=SQL1", iPos
                ' is 7 and Mid from position 9 returns "SQL1".
                strArg = Mid(strParam(iCurPos), iPos + 2)
                ParseArgument = True
            Else
                If iLen > (iCurPos + 1) Then
                    strArg = strParam(iCurPos + 1)
                    ' Increment the Position 
                    iCurPos = iCurPos + 1
                    ParseArgument = True
                End If
            End If
        ElseIf iLen > (iCurPos + 1) AndAlso strParam(iCurPos + 1).StartsWith("=") Then
            If strParam(iCurPos + 1).Length > 1 Then
                strArg = Mid(strParam(iCurPos + 1), 2)
                iCurPos = iCurPos + 1
                ParseArgument = True
            Else
                If iLen > (iCurPos + 2) Then
                    strArg = strParam(iCurPos + 2)
                    ' Increment the Position 
                    iCurPos = iCurPos + 2
                    ParseArgument = True
                End If
            End If
        End If

        'Scan the argument is there is no invalid value
        If ParseArgument Then
            ' A value containing "/" is rejected and strDBParam is left unchanged. This stops a
            ' following switch from being taken as a value.
            If strArg.IndexOf("/") = -1 Then
                strDBParam = strArg.Trim()
            Else
                'Invalid Argument Value encountered
                ParseArgument = False
            End If
        End If

LExit:
        Exit Function

LError:
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description, TraceEventType.Error)
        ParseArgument = False
        GoTo LExit
    End Function

    ' To initialze the error message
    Private Sub InitCurrentStatus()
        ' Reloads the connection details, asks ClsCommon for the SQL edition with the stored
        ' credentials, and shows the server, user and database in the labels. It also sets the
        ' authentication radio buttons to match TrustConnect.
        Dim objIni As clsIniFile
        Dim SQLVersion As String

        On Error GoTo LError
        My.Application.Log.WriteEntry(Now.ToString & "  ::  InitCurrentStatus In ")

        If bInit = False Then
            ' Check for silent installation 
            CheckSilentInstall()
            bInit = True
        End If

        objIni = New clsIniFileClass

        'Fetch the current database name, server name from the connectionstring line
        InitDatabaseDetailsFromConnString()

        ' Fetch the DB Product Level
        SQLVersion = Trim(objIni.ini_get("database", "SQLEdition", ""))
        SQLVersion = objClsCommon.GetSQLEdition(strServer, strUser, strPass, TrustConnect, True, False)

        ' Display the current server name 
        cmbServer.Text = Trim(strServer)
        ' Values are trimmed for display only; the shared fields keep their spacing.
        LabelServerName.Text = Trim(strServer)
        LabelUserName.Text = Trim(strUser)
        LabelDB.Text = Trim(strDatabase)

        If TrustConnect = DEF_YES Then
            rdoWinAuth.Checked = True
        Else
            rdoSqlAuth.Checked = True
        End If

LExit:
        My.Application.Log.WriteEntry(Now.ToString & "  ::  InitCurrentStatus OUT ")
        If Not objIni Is Nothing Then objIni = Nothing
        Exit Sub

LError:
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description, TraceEventType.Error)
        ' Errors are rethrown only for interactive runs. Silent runs just log them and continue.
        If Not bSilent Then Err.Raise(Err.Number, Err.Source, Err.Description)
        GoTo LExit
    End Sub

    ' To fetch the databases names and fill in combo box
    Private Function LoadDataBaseList() As Boolean
        ' Returns True only when at least one database name was added. In that case the first name
        ' is selected and the combo is enabled. Validation failures and errors return False.
        On Error GoTo LError
        My.Application.Log.WriteEntry(Now.ToString & "  ::  LoadDataBaseList In ")

        Dim strServName As String
        Dim rsTmp As ADODB.Recordset
        Dim intRec As Integer
        Dim intRecCnt As Integer
        Dim strDbName As Object

        LoadDataBaseList = False

        ' The Server Combo box should not be empty
        If Trim(cmbServer.Text) = vbNullString Then
            MessageBox.Show("Enter Server Name", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            cmbServer.Focus()
            Exit Function
        End If

        If Not rdoWinAuth.Checked Then
            ' If not windows authentication
            If Trim(txtUserName.Text) = vbNullString Then
                ' User name should not be empty
                MessageBox.Show("Please enter Login ID", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtUserName.Focus()
                Exit Function
            End If
        End If

        ' Clear the existing data in list
        cmbDatabase.Items.Clear()

        ' retrieve the database list that the user has permission for
        strServName = ""
        strServName = GetServerWithPort()
        ' getDatabaseList receives both the raw server text and the server-with-port form.
        rsTmp = objClsCommon.getDatabaseList(cmbServer.Text, txtUserName.Text, txtPassword.Text, TrustConnect, strServName)

        ' An ADODB State of 0 means closed. A closed recordset returns False without a message.
        If rsTmp.State > 0 Then
            ' Assign to database combo box if value gets returned otherwise show error message
            If rsTmp.RecordCount > 0 Then
                intRec = rsTmp.RecordCount
                ' The loop runs RecordCount times, reading the "name" field and moving forward
                ' each time. An unknown count of -1 fails the check above, so nothing is added.
                For intRecCnt = 0 To intRec - 1
                    strDbName = rsTmp.Fields("name").Value
                    cmbDatabase.Items.Add(strDbName)
                    rsTmp.MoveNext()
                Next intRecCnt
            End If

            If cmbDatabase.Items.Count > 0 Then
                cmbDatabase.SelectedIndex = 0
                LoadDataBaseList = True
                cmbDatabase.Enabled = True
            Else
                MessageBox.Show("Database is not available in this server", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If

LExit:
        My.Application.Log.WriteEntry(Now.ToString & "  ::  LoadDataBaseList OUT ")
        If Not rsTmp Is Nothing Then rsTmp = Nothing
        Exit Function

LError:
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description, TraceEventType.Error)
        ' Errors are only logged here, and the function returns the False set at its start.
        GoTo LExit
    End Function

    ' Fetch the database name and server name from the connection string
    Private Sub InitDatabaseDetailsFromConnString()
        ' Reads the connection string from the Database file under strCompassPath, which
        ' Form1_Load sets before the first call. A blank string leaves the shared fields
        ' unchanged. Otherwise GetTokensfromConnString fills DSN, server, database, user, password
        ' and TrustConnect.
        My.Application.Log.WriteEntry(Now.ToString & "  ::  InitDatabaseDetailsFromConnString In ")


        Try

            ' Get the database and server name information
            Dim objODBCutility As New ODBCUtil.ODBCUtil
            Dim strConnectionString As String
            strConnectionString = objODBCutility.ReadConnection(strCompassPath & "\Database", 0)
            If Trim(strConnectionString) <> vbNullString Then
                objClsCommon.GetTokensfromConnString(strConnectionString, strDSN, strServer, strDatabase, strUser, strPass, TrustConnect, False)
            End If

        Catch eX As Exception
            My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description & " " & eX.Message, TraceEventType.Error)
            ' Err is filled from the caught exception here, and it is rethrown only for
            ' interactive runs.
            If Not bSilent Then Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try

        My.Application.Log.WriteEntry(Now.ToString & "  ::  InitDatabaseDetailsFromConnString OUT ")
    End Sub

End Class
