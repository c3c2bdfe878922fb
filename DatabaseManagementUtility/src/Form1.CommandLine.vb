Imports System.IO
Imports SystemUtility.clsIniFileClass
Imports System.Security.AccessControl
Imports System.Data.SqlClient
Imports ODBCUtil.ODBCUtil
Imports Microsoft.Win32
Imports System.Management
Partial Friend Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The Encrypt radio button picks the direction: checked encrypts the stored user passwords and
    ''' unchecked decrypts them. The first stored connection string (index 0) is used. The success
    ''' message shows whenever EncryptDecryptUserPasswords returns without throwing.
    ''' </summary>
    Private Sub Secure_Database_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Secure_Database.Click

        Dim objODBCUtil As ODBCUtil.ODBCUtil = New ODBCUtil.ODBCUtil()
        Dim connectionstring As String = objODBCUtil.ReadConnectionString(0)
        EncryptDecryptUserPasswords(connectionstring, rdoEncrypt.Checked)
        MessageBox.Show("Database Configured Successfully", "Secure Database")
    End Sub

    ''' <summary>
    ''' Works from form-level state that Form1_Load fills from the command line or the stored
    ''' connection string: strServer, strDatabase, strUser, strPass, TrustConnect and strDSN. All
    ''' settings are written only after the privilege check passes and the ADO connection opens.
    ''' </summary>
    Private Sub ChangeDatabase()
        ' Errors jump to ErrHandler. Error 727 resumes at the next statement, and every other
        ' error goes to CleanUp, so the cursor is still reset.
        On Error GoTo ErrHandler

        My.Application.Log.WriteEntry(Now.ToString & "  ::  ChangeDatabase In ")
        Me.Cursor = Cursors.WaitCursor
        Dim bSuccess As Boolean = False
        Dim windir As String
        windir = Environment.GetEnvironmentVariable("windir")

        Dim oClsIniFile As New SystemUtility.clsIniFile()
        Dim bTrustConnect As Boolean
        Dim connObj As ADODB.Connection = New ADODB.Connection()
        Dim DBConStr As String
        ' TrustConnect is compared ignoring case, so "YES" and "Yes" both select Windows
        ' authentication.
        If LCase(TrustConnect) = "yes" Then
            bTrustConnect = True
        Else
            bTrustConnect = False
        End If
        If bTrustConnect Then
            connObj.ConnectionString = strProvider & "Server=" & strServer & ";Database=" & strDatabase & ";Trusted_Connection=Yes;"
            DBConStr = connObj.ConnectionString
        Else
            connObj.ConnectionString = strProvider & "Server=" & strServer & ";Database=" & strDatabase & ";Uid=" & strUser & ";Pwd=" & strPass & ";"
            ' This copy masks the password and is used only for the log line below. The real
            ' password stays in connObj.
            DBConStr = strProvider & "Server=" & strServer & ";Database=" & strDatabase & ";Uid=" & strUser & ";Pwd=*********;"
        End If

        My.Application.Log.WriteEntry(Now.ToString & "  ::  ChangeDatabase In :: connObj.ConnectionString =  " & DBConStr)

        My.Application.Log.WriteEntry(Now.ToString & "  ::  Checking whether User has privilege to change DB. Min req is db_writer and db_reader on that DB")
        If IsPrivilegedClient(connObj.ConnectionString, strDatabase) Then

            My.Application.Log.WriteEntry(Now.ToString & "  ::  PrivilegedClient")

            ' If Open fails, control goes through ErrHandler to CleanUp, so no DSN, ini or
            ' registry value is touched.
            connObj.Open()

            If connObj.State = ADODB.ObjectStateEnum.adStateOpen Then

                ' An empty DSN name falls back to "SQLCompass" before any DSN entry is written.
                If strDSN.Length = 0 Then
                    strDSN = "SQLCompass"
                End If

                Call SetDSNDetails(strDSN, DEF_SERVER, strServer)
                Call SetDSNDetails(strDSN, "Database", strDatabase)
                Call SetDSNDetails(strDSN, "Description", strDriverType)
                Call SetDSNDetails(strDSN, "Driver", strDriverPath)
                Call SetDSNDetails(strDSN, "LastUser", strUser)

                If bTrustConnect Then

                    DBConStr = strProvider & "Server=" & strServer & ";Database=" & strDatabase & ";Trusted_Connection=Yes;Connect Timeout=30;"
                    Call SetDSNDetails(strDSN, "Trusted_Connection", DEF_YES)
                Else
                    DBConStr = strProvider & "Server=" & strServer & ";Database=" & strDatabase & ";UID=" & strUser & ";PWD=" & strPass & ";Connect Timeout=30;"
                    Call SetDSNDetails(strDSN, "Trusted_Connection", DEF_NO)
                End If
                Dim bWow64 As Boolean = False
                Dim strFrontShell As String
                Dim strServ As String
                Dim strComSer As String
                strFrontShell = windir & "\Frontshell.ini"
                Dim ret As Long
                Dim iSvrNameIdx As Integer

                Dim strODBC As String
                strODBC = strCompassPath & "\EXE\ODBC20.EXE"


                ' Frontshell.ini in the Windows folder is updated only if it already exists. It is
                ' never created here.
                If System.IO.File.Exists(strFrontShell) Then
                    strComSer = strServer
                    If Not chkLocal.Checked Then
                        iSvrNameIdx = InStr(strServer, "\")
                        If iSvrNameIdx Then
                            strServ = Mid(strServer, 1, iSvrNameIdx - 1)
                        Else
                            strServ = strServer
                        End If
                    Else
                        strServ = "127.0.0.1"
                    End If
                    ret = WritePrivateProfileString("SETTINGS", "Comm Server Address", strServ, strFrontShell)
                    Dim strOdbcSetting As String
                    Dim strPwd As String

                    If bTrustConnect Then
                        ' In this setting the server name is wrapped in braces and the password is
                        ' never included.
                        strOdbcSetting = strProvider & "server={" & strServer & "};Trusted_Connection=yes;database=" & strDatabase
                    Else
                        strOdbcSetting = strProvider & "server={" & strServer & "};Trusted_Connection=no;uid=" & strUser & ";database=" & strDatabase

                        Dim RegKey As RegistryKey

                        ' Only under SQL authentication, the password is taken from txtPassword
                        ' rather than strPass. It is encoded and stored under the "avark" value,
                        ' and Frontshell.ini carries only the uid.
                        RegKey = My.Computer.Registry.LocalMachine.CreateSubKey(REGPATH_FLEX_PASSWORD)
                        strPwd = EncodeSQLPwd(Trim(txtPassword.Text))
                        RegKey.SetValue("avark", strPwd, RegistryValueKind.ExpandString)
                        RegKey.Close()
                    End If
                    ret = WritePrivateProfileString("SETTINGS", "Database Connection", strOdbcSetting, strFrontShell)
                End If

                Dim OdbcConnectionStr As String = String.Empty

                If bTrustConnect Then

                    ' Same DSN string layout that UpdateConnetionString writes. This string is
                    ' saved to the Database connection file and is also passed to ODBC20.EXE
                    ' below.
                    OdbcConnectionStr = "DSN=" + strDSN + ";DATABASE=" + strDatabase + ";SERVER=" + strServer + ";Trusted_Connection=YES;"
                Else
                    OdbcConnectionStr = "DSN=" + strDSN + ";UID=" + strUser + ";PWD=" + strPass + ";DATABASE=" + strDatabase + ";SERVER=" + strServer + ";"
                End If

                Dim objODBCUtil As ODBCUtil.ODBCUtil = New ODBCUtil.ODBCUtil
                objODBCUtil.WriteConnection(strCompassPath + "\Database", OdbcConnectionStr)

                My.Application.Log.WriteEntry(Now.ToString & "  ::  Write Connection Sucess")

                Dim strSqlEd As String
                Dim strCacheODBFile As String

                ' The ini SQLEdition entry is updated only when the server returns a non-empty
                ' edition, so an empty result keeps the old value.
                strSqlEd = objClsCommon.GetSQLEdition(strServer, strUser, strPass, TrustConnect, bTrustConnect, bSilent)
                If strSqlEd <> vbNullString Then
                    oClsIniFile.ini_write("database", "SQLEdition", strSqlEd)
                End If

                ' Any cached odbc.con is removed so it is not reused with the old database
                ' details.
                strCacheODBFile = strCompassPath & "\Cache\odbc.con"
                If System.IO.File.Exists(strCacheODBFile) Then
                    File.Delete(strCacheODBFile)
                End If

                ' If the installation key is missing, OpenSubKey gives Nothing and GetValue raises
                ' into ErrHandler, which skips the remaining steps. Server installations also run
                ' UpdateDatabase with the authentication mode as DEF_YES or DEF_NO.
                Dim strInstallationType As String = CType(My.Computer.Registry.LocalMachine.OpenSubKey(REGPATH_COMPASSINSTALLATION).GetValue("InstallationType"), String)
                If (strInstallationType = DEF_SERVER) Then
                    If bTrustConnect Then
                        UpdateDatabase(strServer, strUser, strPass, DEF_YES, strDatabase, False)
                    Else
                        UpdateDatabase(strServer, strUser, strPass, DEF_NO, strDatabase, False)
                    End If
                End If
                My.Application.Log.WriteEntry(Now.ToString & "  ::  Database updated Successfully", TraceEventType.Information)

                LabelServerName.Text = strServer
                LabelUserName.Text = strUser
                LabelDB.Text = strDatabase
                ' ODBC20.EXE is launched and waited on only when IsWow64 reports a non-x64 system.
                bWow64 = IsWow64()
                If bWow64 = False Then
                    My.Application.Log.WriteEntry(Now.ToString & "  ::  Write Confile Odbc")
                    objClsCommon.LaunchAppAndWait(strODBC, OdbcConnectionStr)
                End If
                ' The connection is closed only on this success path. An error after Open leaves
                ' it to CleanUp, which does not close it.
                connObj.Close()

            End If
        Else
            My.Application.Log.WriteEntry(Now.ToString & "  ::  Current Server User is not having enough privilege to change DB")
        End If
        My.Application.Log.WriteEntry(Now.ToString & "  ::  ChangeDatabase OUT ")

CleanUp:
        If Not oClsIniFile Is Nothing Then
            oClsIniFile = Nothing
        End If

        Me.Cursor = Cursors.Default

        Exit Sub

ErrHandler:
        My.Application.Log.WriteEntry(Now.ToString & "  ::  " & Err.Number.ToString & " " & Err.Description, TraceEventType.Error)
        Select Case Err.Number
            Case 727
                Resume Next

        End Select

        GoTo CleanUp

    End Sub


    ''' <summary>
    ''' A 64-bit process (pointer size 8) gives True. A 32-bit process gives True only when
    ''' IsWow64Process succeeds and sets the ByRef result to True. VB's And and Or do not
    ''' short-circuit, so IsWow64Process is called in both cases.
    ''' </summary>
    Private Function Is64BitOperatingSystem() As Boolean
        On Error GoTo ErrHandler

        Is64BitOperatingSystem = False
        Dim currentProcess As System.Diagnostics.Process = System.Diagnostics.Process.GetCurrentProcess()

        Is64BitOperatingSystem = ((IntPtr.Size = 8) Or (IntPtr.Size = 4 And IsWow64Process(currentProcess.Handle, Is64BitOperatingSystem) And Is64BitOperatingSystem))
        Exit Function

' After logging, the function returns the value it held when the error occurred, which is False
' unless IsWow64Process had already set it.
ErrHandler:
        My.Application.Log.WriteException(Err.GetException)
        My.Application.Log.WriteException(Err.GetException.GetBaseException)
        My.Application.Log.WriteEntry(Err.GetException.StackTrace)
    End Function

    ''' <summary>
    ''' Returns True when the WMI system type contains "x64", e.g. "x64-based PC". If several
    ''' objects come back, only the last one counts.
    ''' </summary>
    Private Function IsWow64() As Boolean
        On Error GoTo ErrHandler
        IsWow64 = False
        Dim strSystemType As String = ""
        Dim strProgFiles As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles
        Dim objWMIService As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT systemtype FROM Win32_ComputerSystem")
        For Each objItem As Management.ManagementObject In objWMIService.Get
            strSystemType = objItem("systemtype").ToString
        Next
        If LCase(strSystemType).Contains("x64") Then IsWow64 = True
        Exit Function

' If WMI fails, a Program Files path containing "(x86)" is taken as a sign of a 64-bit system.
ErrHandler:
        My.Application.Log.WriteEntry(Now.ToString & " IsWow64 ::  " & Err.Number.ToString & " " & Err.Description, TraceEventType.Error)
        If LCase(strProgFiles).Contains("(x86)") Then IsWow64 = True

    End Function
    ''' <summary>
    ''' Each argument, including index 0, is matched whole and ignoring case, and the first match
    ''' ends the scan. "/s" sets both silent flags, while "/dsn" sets only bSilent. Both untick
    ''' chkLocal, so ChangeDatabase writes the server host rather than 127.0.0.1.
    ''' </summary>
    Public Sub CheckSilentInstall()
        On Error GoTo ErrHandler
        Dim i As Integer
        Dim Args() As String = Environment.GetCommandLineArgs
        Dim NoOfArgs As Integer = Args.Length
        bSilent = False
        bSilentInstall = False
        For i = 0 To NoOfArgs - 1
            If LCase(Args(i)) = "/s" Then
                bSilent = True
                bSilentInstall = True
                chkLocal.Checked = False
                Exit For
            ElseIf LCase(Args(i)) = "/dsn" Then
                bSilent = True
                chkLocal.Checked = False
                Exit For
            End If
        Next
        Exit Sub

ErrHandler:
        My.Application.Log.WriteEntry(Now.ToString & "  CheckSilentInstall ::  " & Err.Number.ToString & " " & Err.Description, TraceEventType.Error)


    End Sub

End Class
