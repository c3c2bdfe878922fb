' Gathers SQL Server helper routines for a database management tool: it builds ODBC connection
' strings, runs queries and maintenance statements (backup, restore, drop), lists servers and
' databases, and checks names, folders and logins. Most database work follows one path:
' GetConnectionString builds a string from server and credentials, prefixed by the driver text
' cached in strProvider, and ExecuteSQLQuery opens a new ADODB connection, runs the statement and
' reports failure through its ByRef bIsfailed flag and optional message boxes rather than by
' throwing. strProvider is filled on first need from GetDriverConnectionString, which picks an
' ODBC driver from the Windows version number, and is reused by every later call on the same
' instance. GetInstanceName reduces host\instance server names to the instance, and the instance
' decides which ReportServer databases count as system databases in listing and validation.
Imports System.Text.RegularExpressions

Friend Class ClsCommon
    ''' <summary>
    ''' Normalised values for the trusted-connection flag; GetConnectionString compares strTrust
    ''' with YES case-sensitively, so only the exact text "Yes" selects Windows authentication.
    ''' </summary>
    Private Const YES As String = "Yes"
    Private Const NO As String = "No"
    ''' <summary>
    ''' ODBC handle type for a connection handle, passed to SQLAllocHandle to get the connection
    ''' handle that SQLBrowseConnect needs.
    ''' </summary>
    Private Const SQL_HANDLE_DBC As Short = 2
    Private Const UTILITY_NAME As String = "Database Management Utility"
    ''' <summary>
    ''' Driver prefix such as "Driver={SQL Server};", ending in ";" so "Server=..." can follow it
    ''' directly. It stays Nothing until a method that needs it calls GetDriverConnectionString, and
    ''' after that the same text is reused for the life of the instance.
    ''' </summary>
    Private strProvider As String

    ''' <summary>
    ''' ODBC API entry points used only by getSQLServerList to browse for servers; handles are
    ''' passed as IntPtr and every call returns a Short return code.
    ''' </summary>
    Private Declare Function SQLAllocEnv Lib "odbc32.dll" (ByRef phenv As IntPtr) As Short
    Private Declare Function SQLAllocHandle Lib "odbc32.dll" (ByVal hType As Short, ByVal hInput As IntPtr, ByRef phOutput As IntPtr) As Short
    Private Declare Function SQLBrowseConnect Lib "odbc32.dll" (ByVal hDbc As IntPtr, ByVal szConnStrIn As String, ByVal cbConnStrIn As Short, ByVal szConnStrOut As String, ByVal cbConnStrOutMax As Short, ByRef pcbconnstrout As Short) As Short
    Private Declare Function SQLDisconnect Lib "odbc32.dll" (ByVal hDbc As IntPtr) As Short
    Private Declare Function SQLFreeConnect Lib "odbc32.dll" (ByVal hDbc As IntPtr) As Short
    Private Declare Function SQLFreeEnv Lib "odbc32.dll" (ByVal hEnv As IntPtr) As Short
    ''' <summary>
    ''' ANSI entry point; the result is declared Long and IsNetworkPath treats only the value 1 as a
    ''' network path.
    ''' </summary>
    Private Declare Function PathIsNetworkPath Lib "shlwapi" Alias "PathIsNetworkPathA" (ByVal pszPath As String) As Long

    ' Getting edition of the SQL Server.
    Public Function GetSQLEdition(ByRef strServer As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrust As String, ByRef blnLoadtime As Boolean, Optional ByVal bSilent As Boolean = False) As String
        ' Errors jump to ErrHandler, which logs and jumps back to ErrorRoutine, so the caller
        ' always gets a string: the trimmed edition text, or "" when the query failed, returned no
        ' row or raised. At load time (blnLoadtime True) message boxes are turned off and bSilent
        ' is passed on, so a failure at startup gives no dialog; otherwise ExecuteSQLQuery may
        ' show its validation messages.
        On Error GoTo ErrHandler
        Const EXMNAME As String = "GetSQLEdition"
        Dim strConn As String
        Dim strVersion As String
        Dim rsGetEdition As ADODB.Recordset
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " In")

        strVersion = ""
        strConn = GetConnectionString(strServer, strUser, strPass, strTrust)
        rsGetEdition = New ADODB.Recordset

        If blnLoadtime = True Then
            rsGetEdition = ExecuteSQLQuery("SELECT CAST(SERVERPROPERTY('edition') AS VARCHAR) ", strConn, False, False, bSilent)
        Else
            rsGetEdition = ExecuteSQLQuery("SELECT CAST(SERVERPROPERTY('edition') AS VARCHAR) ", strConn, True, False)
        End If

        ' A failed query comes back as a closed recordset (State 0), so the State check keeps
        ' Fields from being read on it.
        If rsGetEdition.State > 0 Then
            If rsGetEdition.RecordCount > 0 Then
                strVersion = Trim(rsGetEdition.Fields(0).Value)
            End If
        End If

ErrorRoutine:
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & strVersion)
        ' Only the local reference is dropped here; the recordset is not explicitly closed.
        If Not rsGetEdition Is Nothing Then
            rsGetEdition = Nothing
        End If
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " Out")
        Return strVersion
' Reached only through On Error; the normal path returns at the line above and never falls into
' this block.
ErrHandler:
        My.Application.Log.WriteException(Err.GetException)
        My.Application.Log.WriteException(Err.GetException.GetBaseException)
        My.Application.Log.WriteEntry(Err.GetException.StackTrace)
        'Runtime Error at Form Load is Not Shown to the user
        GoTo ErrorRoutine
    End Function


    ' Get tokens from ODBC connection string
    Public Function GetTokensfromConnString(ByRef strConn As String, ByRef strDSN As String, ByRef strServer As String, ByRef strDB As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrusted_Connection As String, Optional ByVal bSilent As Boolean = False)

        ' Fills the ByRef outputs from an ODBC-style string split on ";". Each segment is tested
        ' with Contains, so a key found anywhere in a segment counts, and a later matching segment
        ' overwrites an earlier one. Example: "DSN=Sales;UID=sa;PWD=x" gives DSN "Sales", user
        ' "sa", password "x" and trust "No". The checks below read .Length on strUser, strPass and
        ' strTrusted_Connection, so callers must pass non-Nothing strings; otherwise the error
        ' goes to ErrHandler, which raises it again unless bSilent is set.
        On Error GoTo ErrHandler
        Const EXMNAME As String = "DatabaseManagementUtility::clsCommon::GetTokensfromConnString"

        Dim arrStrSplitConn() As String

        Dim strTemp As String

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  GetTokensfromConnString In")

        arrStrSplitConn = strConn.Split(";")

        For Each strTemp In arrStrSplitConn
            If strTemp.Contains("DSN=") = True Then
                strDSN = strTemp
                ' Replace removes every "DSN=" in the segment, not just the leading key, and Trim
                ' drops spaces around the value.
                strDSN = strDSN.Replace("DSN=", "").Trim()
            End If
            If strTemp.Contains("UID=") = True Then
                strUser = strTemp
                strUser = strUser.Replace("UID=", "").Trim()
            End If
            If strTemp.Contains("PWD=") = True Then
                strPass = strTemp
                strPass = strPass.Replace("PWD=", "").Trim()
            End If
            If strTemp.Contains("Trusted_Connection=") = True Then
                strTrusted_Connection = strTemp
                strTrusted_Connection = strTrusted_Connection.Replace("Trusted_Connection=", "").Trim()
                ' Any value other than "yes" in any letter case, including an empty one, is stored
                ' as "No".
                If UCase(strTrusted_Connection) = "YES" Then
                    strTrusted_Connection = YES
                Else
                    strTrusted_Connection = NO
                End If
            End If
        Next

        ' With neither user nor password in the string, Windows authentication is assumed even
        ' when Trusted_Connection said otherwise; with credentials but no Trusted_Connection key,
        ' trust defaults to "No".
        If strUser.Length = 0 And strPass.Length = 0 Then
            strTrusted_Connection = YES
        ElseIf strTrusted_Connection.Length = 0 Then
            strTrusted_Connection = NO
        End If

        ' Server and database are not read from the connection string itself; they are looked up
        ' by DSN name through GETDSNDetails.
        strServer = GETDSNDetails(strDSN, "Server")
        strDB = GETDSNDetails(strDSN, "Database")

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  GetTokensfromConnString Out")

ErrorRoutine:
        Exit Function
ErrHandler:
        My.Application.Log.WriteException(Err.GetException)
        My.Application.Log.WriteException(Err.GetException.GetBaseException)
        My.Application.Log.WriteEntry(Err.GetException.StackTrace)
        If Not bSilent Then
            Err.Raise(Err.Number, EXMNAME, Err.Description)
        End If
        GoTo ErrorRoutine
    End Function

    ''' <summary>
    ''' Lists SQL Server names visible through ODBC browsing: allocate environment and connection
    ''' handles, call SQLBrowseConnect on a connection string that names only the driver and a local
    ''' server, cut the server list out of the returned text and split it on commas. On error, the
    ''' cursor is reset and the error is raised again unless bSilent is set; with bSilent the array
    ''' is returned as it stands, which is Nothing if the split was never reached.
    ''' </summary>
    Public Function getSQLServerList(Optional ByVal bSilent As Boolean = False) As String()
        On Error GoTo ErrHandler
        Const EXMNAME As String = "ChangeDatabaseSelection::clsCommon::getSQLServerList"
        Dim retcode As Int32
        Dim hdbc As IntPtr
        Dim henv As IntPtr
        Dim maxlen As Int32
        Dim strCon As String
        Dim strRes As String
        Dim arrServers() As String

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  getSQLServerList In")
        ' strProvider is prepared here for later calls, but the browse string below uses its own
        ' fixed driver name.
        If strProvider Is Nothing Then
            strProvider = GetDriverConnectionString()
        End If

        strCon = "Driver={SQL Server};SERVER=(local);"
        ' SQLBrowseConnect writes into the string buffer passed to it, so the buffer is pre-sized
        ' to 32000 characters and trimmed afterwards to the length the call reports in maxlen.
        strRes = Space(32000)
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  getSQLServerList :: strCon = " & strCon)

        ' The return codes are only logged; the code goes on whatever they are.
        retcode = SQLAllocEnv(henv)
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  getSQLServerList :: retcode from  SQLAllocEnv = " & retcode)

        retcode = SQLAllocHandle(SQL_HANDLE_DBC, henv, hdbc)
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  getSQLServerList :: retcode from  SQLAllocHandle = " & retcode)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        retcode = SQLBrowseConnect(hdbc, strCon, Len(strCon), strRes, Len(strRes) + 2, maxlen)
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  getSQLServerList :: retcode from  SQLBrowseConnect = " & retcode)

        strRes = Left(strRes, maxlen)
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  getSQLServerList ::strOutCon = " & strRes)

        ' Takes the text between "Server={" and the first "}" in the output. Example: output
        ' "Server={A,B\X};" has "Server={" at 1, so the slice starts at 9; "}" is at 14, so the
        ' length is 14 - 9 = 5, giving "A,B\X", which the split turns into "A" and "B\X".
        strRes = Mid(strRes, InStr(1, strRes, "Server={") + 8, InStr(1, strRes, "}") - (InStr(1, strRes, "Server={") + 8))
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  getSQLServerList ::strOutCon = " & strRes)

        arrServers = Split(strRes, ",", -1)

        System.Windows.Forms.Cursor.Current = Cursors.Default

        ' Handles are released in reverse order of allocation: disconnect and free the connection
        ' before freeing the environment it belongs to.
        retcode = SQLDisconnect(hdbc)
        retcode = SQLFreeConnect(hdbc)
        retcode = SQLFreeEnv(henv)

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  getSQLServerList Out")

ErrorRoutine:
        Return arrServers
ErrHandler:
        My.Application.Log.WriteException(Err.GetException)
        My.Application.Log.WriteException(Err.GetException.GetBaseException)
        My.Application.Log.WriteEntry(Err.GetException.StackTrace)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        If Not bSilent Then
            Err.Raise(Err.Number, EXMNAME, Err.Description)
        End If
        GoTo ErrorRoutine
    End Function
    ''' <summary>
    ''' Returns an ADODB recordset of user database names for a server, sorted by name.
    ''' strServerPort, when not empty, is used only to build the connection; the instance name,
    ''' which picks the ReportServer names to exclude, always comes from strServer. There is no
    ''' local error handling, and a failed query gives a closed recordset, with the dialogs that
    ''' ExecuteSQLQuery shows.
    ''' </summary>
    Public Function getDatabaseList(ByRef strServer As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrust As String, Optional ByRef strServerPort As String = "") As ADODB.Recordset
        Dim rsDBList As ADODB.Recordset

        Dim strQuery As String
        Dim strInstanceName As String
        Dim strConnString As String = ""
        Const EXMNAME As String = "getDatabaseList"

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " In")

        If strServerPort <> "" Then
            strConnString = GetConnectionString(strServerPort, strUser, strPass, strTrust)
        Else
            strConnString = GetConnectionString(strServer, strUser, strPass, strTrust)
        End If

        strInstanceName = "" 'clear any prev value

        strInstanceName = GetInstanceName(strServer)

        strQuery = String.Empty

        ' A default instance hides ReportServer and ReportServerTempDB; a named instance hides
        ' ReportServer$<instance> and ReportServer$<instance>TempDB instead. Example: strServer
        ' "HOST\SALES" excludes 'ReportServer$SALES' and 'ReportServer$SALESTempDB'.
        If strInstanceName = "MSSQLSERVER" Then

            strQuery = String.Format("SELECT name FROM master.dbo.sysdatabases where name not in ('master','model','msdb','pubs','tempdb','Northwind','Resource','Distribution','ReportServer','ReportServerTempDB')order by name")
        Else
            'Database
            strQuery = String.Format("SELECT name FROM master.dbo.sysdatabases where name not in ('master','model','msdb','pubs','tempdb','Northwind','Resource','Distribution','{0}','{1}')order by name", "ReportServer$" & Replace(strInstanceName, "'", "''"), "ReportServer$" & Replace(strInstanceName, "'", "''") & "TempDB")
        End If

        rsDBList = ExecuteSQLQuery(strQuery, strConnString, True)

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " Out")

        Return rsDBList
    End Function
    '------------------------------------------------------
    'Purpose    : Backup Databae
    'Parameters : Databse Server ,UserName, Password,TrustedConnection Status
    '             Databse Name and File Path to save
    'Return   : Boolean  
    '------------------------------------------------------
    Public Function BackUpDatabase(ByRef strServer As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrust As String, ByRef strDBName As String, ByRef strBakFilePath As String, ByRef strBackedupFileName As String) As Boolean
        ' Writes a full backup to a new timestamped .bak file in a Backup subfolder of
        ' strBakFilePath, creating the folder when absent. strBackedupFileName receives the full
        ' path before the statement runs, so the caller gets it even when the backup fails.
        ' Returns True only when ExecuteSQLQuery reports no failure; an exception from folder
        ' creation leaves the default False and skips the "Out" log entry.
        Const EXMNAME As String = "BackUpDatabase"
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " In")
        Dim strConnString As String
        Dim strBackupQry As String
        Dim strBackUpPath As String
        Dim bIsfailed As Boolean

        strConnString = GetConnectionString(strServer, strUser, strPass, strTrust)
        Dim rsBackUp As New ADODB.Recordset
        Try
            strBackUpPath = strBakFilePath + "\Backup"
            If Not System.IO.Directory.Exists(strBackUpPath) Then
                System.IO.Directory.CreateDirectory(strBackUpPath)
            End If

            ' Example name: database "Sales" gives "<path>\Backup\Sales_MMddyy_HHmmss.bak" with
            ' the current local time, so two backups of the same database in the same second would
            ' share a name.
            strBackUpPath = strBackUpPath + "\" + strDBName + "_" + System.DateTime.Now.ToString("MMddyy_HHmmss") + ".bak"
            strBackedupFileName = strBackUpPath
            ' "]" is doubled so the name stays inside the bracketed identifier, and "'" is doubled
            ' for the quoted path. INIT overwrites any backup sets already in the target file and
            ' SKIP skips the checks on existing media.
            strBackupQry = "BACKUP DATABASE [" & Replace(strDBName, "]", "]]") & "] TO DISK = '" & Replace(strBackUpPath, "'", "''") & "' WITH INIT, SKIP"

            My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & strBackupQry)

            bIsfailed = False
            ' ExecuteSQLQuery catches its own errors, so a failed BACKUP shows up only in
            ' bIsfailed, not as an exception in the Catch below.
            ExecuteSQLQuery(strBackupQry, strConnString, True, bIsfailed)
            If bIsfailed = False Then
                BackUpDatabase = True
                My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & "Backup Successfully completed.Bak File path:" & strBackUpPath)
            End If

        Catch ex As Exception
            My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & Err.Number.ToString() & " " & Err.Description & " " & ex.Message, TraceEventType.Error)
            ' Only "Access is denied" errors get a dialog; every other exception is just logged,
            ' and both paths end at ErrorRoutine with the result still False.
            If ex.Message.Contains("Access is denied") = True Then
                MessageBox.Show("Please check access rights to the selected folder or Remove the Read-only property of folder" & System.Environment.NewLine & ex.Message, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                GoTo ErrorRoutine
            End If
            GoTo ErrorRoutine
        End Try

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " Out")
ErrorRoutine:
        If Not rsBackUp Is Nothing Then
            rsBackUp = Nothing
        End If
    End Function

    '------------------------------------------------------
    'Purpose    : Restore Databae
    'Parameters : Databse Server ,UserName, Password,TrustedConnection Status
    '             Databse Name and File Path to save
    'Return   : Boolean
    '------------------------------------------------------
    Public Function RestoreDatabase(ByRef strServer As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrust As String, ByRef strDBName As String, ByRef strBakFilePath As String, ByRef strInsPath As String) As Boolean
        ' Restores a .bak file as strDBName, moving its data and log files into the server data
        ' folder under new timestamped names. Before each attempt compact.exe is run on that
        ' folder to uncompress it. The loop body normally runs once; it repeats only when the
        ' Catch sees the compressed-file error, which reruns compact.exe and starts over. Returns
        ' True only when the RESTORE statement reports no failure.
        Const EXMNAME As String = "RestoreDatabase"
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " In")

        Dim strConnString As String
        Dim strRestoreQry As String
        Dim rsRestore As ADODB.Recordset
        Dim bRestoreDB As Boolean
        Dim strDataFilePath As String
        Dim strLogFilePath As String
        Dim strCmdArgs As String
        Dim strDataFileName As String
        Dim strLogFileName As String
        Dim SvrDataPath As String
        Dim Arg As String
        Dim CompactEXE As String
        Dim bIsfailed As Boolean = False

        strConnString = GetConnectionString(strServer, strUser, strPass, strTrust)
        rsRestore = New ADODB.Recordset
        bRestoreDB = False
        Dim strInstanceName As String = GetInstanceName(strServer)
        ' The data folder is looked up once from the instance name and reused for every attempt
        ' and for the new file paths.
        SvrDataPath = GetServerDataPath(strInstanceName)
        Do
            Try

                My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " In")
                'To uncompress the Hardware Database folder
                CompactEXE = "compact.exe"
                ' /u uncompresses, /s recurses through the folder, /a includes hidden and system
                ' files, /q keeps output short and /i continues past errors; the path is quoted so
                ' spaces in it survive.
                strCmdArgs = " /u /s:""" & SvrDataPath & """ /a /q /i"
                My.Application.Log.WriteEntry(Now.ToString() & "  ::  before calling LaunchAppAndWait")
                ' LaunchAppAndWait blocks until compact.exe exits and swallows its own errors, so
                ' the restore continues even if the uncompress step failed.
                LaunchAppAndWait(CompactEXE, strCmdArgs)
                strRestoreQry = "RESTORE FILELISTONLY FROM DISK = '" & Replace(strBakFilePath, "'", "''") & "'"


                My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & strRestoreQry)
                rsRestore = ExecuteSQLQuery(strRestoreQry, strConnString, True)
                ' FILELISTONLY gives the logical data file name in the first row and the log file
                ' name in the second.
                strDataFileName = rsRestore.Fields(0).Value.ToString()
                ' Moves from the data-file row to the log-file row; see the note on the RESTORE
                ' statement about the two-row expectation.
                rsRestore.MoveNext()
                strLogFileName = rsRestore.Fields(0).Value.ToString()
                ' Both names use the same minute-resolution timestamp, for example "<data
                ' path>\Sales_<ddMMyyHHmm>_Data.mdf" and "..._Log.ldf", so a second restore of the
                ' same name in the same minute would target the same files.
                strDataFilePath = SvrDataPath + "\" + strDBName + "_" + System.DateTime.Now.ToString("ddMMyyHHmm") + "_Data.mdf"
                strLogFilePath = SvrDataPath + "\" + strDBName + "_" + System.DateTime.Now.ToString("ddMMyyHHmm") + "_Log.ldf"

                ' Expects FILELISTONLY to return at least two rows: row 0 is moved as the data
                ' file and row 1 as the log file. With fewer rows, or none, reading the fields
                ' raises an error that goes to the Catch and then to ErrorRoutine. FILE=1 picks the first backup set in the
                ' file, and STATS=10 reports progress every 10 percent.
                strRestoreQry = "RESTORE DATABASE [" & Replace(strDBName, "]", "]]") & "] " & _
                                "FROM DISK = '" & Replace(strBakFilePath, "'", "''") & "' " & _
                                "WITH FILE=1, MOVE '" & Replace(strDataFileName, "'", "''") & "' TO '" & Replace(strDataFilePath, "'", "''") & "'," & _
                                "MOVE '" & Replace(strLogFileName, "'", "''") & "' TO '" & Replace(strLogFilePath, "'", "''") & "',NOUNLOAD, STATS = 10"
                ' Every name and path in the statement has "'" doubled for its string literal and
                ' "]" doubled in the database identifier.
                My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & strRestoreQry)
                ' A failed RESTORE is reported by ExecuteSQLQuery and comes back through bIsfailed.
                ExecuteSQLQuery(strRestoreQry, strConnString, True, bIsfailed)
                ' GoTo leaves the loop and the Try block, so bRestoreDB stays False and the "Out"
                ' log entry is skipped.
                If bIsfailed Then GoTo ErrorRoutine
                bRestoreDB = True
                My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & "Restore Successfully completed")

            Catch ex As Exception
                My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & Err.Number.ToString() & " " & Err.Description & " " & ex.Message, TraceEventType.Error)
                ' Both phrases must appear; only then is the folder uncompressed again and the
                ' whole attempt, including the first compact.exe run and FILELISTONLY, repeated.
                ' There is no retry limit in this loop.
                If ex.Message.Contains("The file must be decompressed") = True And ex.Message.Contains("is compressed but does not reside in a read-only database or filegroup") = True Then
                    Arg = "compact.exe"
                    strCmdArgs = " /u /s:""" & SvrDataPath & """ /a /q /i"
                    LaunchAppAndWait(Arg, strCmdArgs)
                    Continue Do
                Else
                    GoTo ErrorRoutine
                End If
            End Try
            ' Reached after a successful attempt; without it the Do loop would restore again.
            Exit Do
        Loop

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " Out")
ErrorRoutine:
        If Not rsRestore Is Nothing Then
            rsRestore = Nothing
        End If

        Return bRestoreDB
    End Function


    '------------------------------------------------------
    'Purpose    :delete Databae
    'Parameters : Databse Server ,UserName, Password,TrustedConnection Status
    '             Databse Name
    'Return   : Boolean  
    '------------------------------------------------------
    Public Function DeleteDatabase(ByRef strServer As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrust As String, ByRef strDBName As String) As Boolean
        ' Drops the named database and returns True only when ExecuteSQLQuery reports no failure;
        ' on failure ExecuteSQLQuery may already have shown a dialog. The name is bracketed with
        ' "]" doubled, so any text is sent as one identifier.
        Const EXMNAME As String = "DeleteDatabase"
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  ClsCommon ::" & EXMNAME & " In")
        Dim strConnString As String
        Dim strDropquery As String
        Dim bIsfailed As Boolean

        DeleteDatabase = False
        strConnString = GetConnectionString(strServer, strUser, strPass, strTrust)

        strDropquery = "DROP DATABASE [" & Replace(strDBName, "]", "]]") & "]"
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & strDropquery)

        bIsfailed = False
        ExecuteSQLQuery(strDropquery, strConnString, True, bIsfailed)
        If bIsfailed = False Then
            DeleteDatabase = True
        End If

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " Out")

    End Function

    ''' <summary>
    ''' Returns True when a row with that exact name comes back from SysDatabases and False when
    ''' none does. If the query fails, the recordset stays closed, neither branch runs, and the
    ''' function returns the Boolean default, False.
    ''' </summary>
    Public Function IsDatabaseExist(ByRef strServer As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrust As String, ByRef strDBName As String) As Boolean
        Const EXMNAME As String = "IsDatabaseExist"
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " In")

        Dim strConnString As String
        Dim strQuery As String
        Dim rsDbExists As ADODB.Recordset

        strConnString = GetConnectionString(strServer, strUser, strPass, strTrust)
        rsDbExists = New ADODB.Recordset

        ' The name is compared as a string literal with "'" doubled; the connection string names
        ' no database, so the query runs in the login's default database.
        strQuery = "Select Name From SysDatabases Where Name = '" & Replace(strDBName, "'", "''") & "'"

        rsDbExists = ExecuteSQLQuery(strQuery, strConnString, True)

        If rsDbExists.State > 0 Then
            If rsDbExists.RecordCount > 0 Then
                IsDatabaseExist = True
            Else
                IsDatabaseExist = False
            End If
        End If

        If Not rsDbExists Is Nothing Then
            rsDbExists = Nothing
        End If
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " Out")
    End Function

    '------------------------------------------------------
    'Purpose   :Is MSDE version
    'Parameters:Srver name,login and password
    'Return    :bolean
    '------------------------------------------------------
    Public Function IsMSDE(ByRef strServer As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrust As String) As Boolean

        ' Returns True only when the edition text from GetSQLEdition contains "Desktop Engine". It
        ' calls GetSQLEdition in load-time mode, so a failed query shows no dialog and simply
        ' gives False.
        Const EXMNAME As String = "IsMSDE"
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " In")

        Dim strSqlVersion As String

        strSqlVersion = ""
        strSqlVersion = GetSQLEdition(strServer, strUser, strPass, strTrust, True)
        IsMSDE = False
        If strSqlVersion.Length > 0 Then
            If strSqlVersion.Contains("Desktop Engine") Then
                IsMSDE = True
            End If
        End If

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " Out")
    End Function

    ''' <summary>
    ''' Returns 1 when the folder is usable and 0 otherwise, showing a dialog for the first check
    ''' that fails, in this order: folder missing, "'" in the path, a drive root such as "C:\", then
    ''' required files missing. An exception is logged and the Integer default 0 is returned.
    ''' </summary>
    Public Function validateInputAccessDBPath(strDBPath As String) As Integer
        Const EXMNAME As String = "validateInputAccessDBPath"
        Dim StrAccDBPath As String
        Dim missingFileNames As String
        Dim strError As String

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " Entry")

        Try
            My.Application.Log.WriteEntry(Now.ToString() & "  ::  within validateInputAccessDBPath :: begining ")
            If Not System.IO.Directory.Exists(strDBPath) Then
                MessageBox.Show("Folder " & strDBPath & " does not exist.", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return 0
            ElseIf strDBPath.Contains("'") Then
                MessageBox.Show("Input Path should not contain Character(').", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return 0
            ElseIf strDBPath.EndsWith(":\") Then
                MessageBox.Show("Database can't be migrated from root drives like (C:, D: and etc)." + vbCrLf + "Create a folder under root drive (C:, D: and etc), then copy the files to the folder and try again", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return 0
            Else
                ' All four files are checked before reporting, so a single dialog lists every
                ' missing name, one per line after the header text.
                missingFileNames = ""
                strError = "The following files are missing in the folder " & strDBPath & "."
                StrAccDBPath = strDBPath + "\" + "Download.mdb"

                If System.IO.File.Exists(StrAccDBPath) <> True Then
                    missingFileNames = "Download.mdb"
                End If

                StrAccDBPath = strDBPath + "\" + "History.mdb"

                If System.IO.File.Exists(StrAccDBPath) <> True Then
                    missingFileNames = missingFileNames + vbCrLf + "History.mdb"
                End If

                StrAccDBPath = strDBPath + "\" + "E20001.mdb"

                If System.IO.File.Exists(StrAccDBPath) <> True Then
                    missingFileNames = missingFileNames + vbCrLf + "E20001.mdb"
                End If

                StrAccDBPath = strDBPath + "\" + "System.mda"

                If System.IO.File.Exists(StrAccDBPath) <> True Then
                    missingFileNames = missingFileNames + vbCrLf + "System.mda "
                End If

                If missingFileNames <> "" Then
                    strError = strError + vbCrLf + missingFileNames
                    MessageBox.Show(strError, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return 0
                End If
            End If
            My.Application.Log.WriteEntry(Now.ToString() & "  ::  within validateInputAccessDBPath :: end ")
            Return 1
        Catch ex As Exception
            My.Application.Log.WriteException(Err.GetException)
        End Try
    End Function

    ''' <summary>
    ''' Starts strEXE with the given arguments in a hidden window and waits for it to exit, calling
    ''' DoEvents in the wait loop so the form keeps handling messages. The exit code is not read,
    ''' and any exception is only logged, so callers cannot tell whether the program ran or
    ''' succeeded.
    ''' </summary>
    Public Sub LaunchAppAndWait(strEXE As String, strCmdArgs As String)

        Const EXMNAME As String = "LaunchAppAndWait"
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " In")

        Dim proc As System.Diagnostics.Process
        Cursor.Current = Cursors.WaitCursor

        Try
            My.Application.Log.WriteEntry(Now.ToString() & "  ::  strEXE = " & strEXE)

            proc = New System.Diagnostics.Process

            proc.StartInfo.FileName = strEXE
            proc.StartInfo.Arguments = strCmdArgs

            ' To hide the console window of the launched application
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            proc.StartInfo.CreateNoWindow = True

            proc.Start()

            ' Busy wait: DoEvents lets queued window messages run between checks of HasExited.
            Do While Not proc.HasExited
                System.Windows.Forms.Application.DoEvents()
            Loop
            proc.Close()

        Catch ex As Exception
            My.Application.Log.WriteException(Err.GetException)
        End Try
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns True only when PathIsNetworkPath returns exactly 1; any other value, including other
    ''' non-zero results, counts as not a network path. The API is called twice, once for the log
    ''' entry and once for the test.
    ''' </summary>
    Public Function IsNetworkPath(strPath As String) As Boolean
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  within IsNetworkPath :: begining ")
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  strPath = " & strPath)
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  PathIsNetworkPath(strPath) = " & PathIsNetworkPath(strPath).ToString())
        If PathIsNetworkPath(strPath) = 1 Then
            My.Application.Log.WriteEntry(Now.ToString() & "  ::  PathIsNetworkPath = true ")
            Return True
        Else
            My.Application.Log.WriteEntry(Now.ToString() & "  ::  within IsNetworkPath :: End ")
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns True for the fixed system names in any letter case, and for the ReportServer pair
    ''' that matches the server's instance: plain names on the default instance, "$&lt;instance&gt;"
    ''' names on a named one. Example: server "HOST\SALES" and name "reportserver$salestempdb" match
    ''' case 3 after UCase on both sides. An exception gives the Boolean default, False.
    ''' </summary>
    Public Function IsSystemDatabaseName(strDBName As String, strServer As String) As Boolean
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  IsSystemDatabaseName In")
        Try
            'Define System Databases based on strInstanceName
            Dim strInstanceName As String

            strInstanceName = GetInstanceName(strServer)
            ' The anchors make the whole name match, so "master" matches but "master2" does not.
            If Regex.IsMatch(strDBName, "^(master|model|msdb|pubs|tempdb|Northwind|Resource|Distribution)$", RegexOptions.IgnoreCase) Then
                'Case 1: system databases
                Return True
            ElseIf IsDefaultInstance(strInstanceName) And (UCase("ReportServer") = UCase(strDBName) Or UCase("ReportServerTempDB") = UCase(strDBName)) Then
                'Case 2
                'MSSQLSERVER
                'DBNAme(ReportServer,ReportServerTempDB)
                Return True
            ElseIf (Not IsDefaultInstance(strInstanceName)) And (UCase("ReportServer$" & strInstanceName) = UCase(strDBName) Or UCase("ReportServer$" & strInstanceName & "TempDB") = UCase(strDBName)) Then
                'Case 3
                'Not MSSQLSERVER
                Return True
            Else
                ' Also reached for a ReportServer name that belongs to a different instance than
                ' the one in strServer.
                Return False
            End If
        Catch ex As Exception
            My.Application.Log.WriteException(Err.GetException)
        End Try
    End Function
    ''' <summary>
    ''' Callers here pass an instance name from GetInstanceName, not a full server name; the
    ''' comparison is case-sensitive, so "mssqlserver" in lower case is treated as a named instance.
    ''' </summary>
    Public Function IsDefaultInstance(ByRef strServer As String) As Boolean
        If strServer = "MSSQLSERVER" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks credentials by opening and closing a client-cursor ADODB connection; True only when
    ''' Open succeeds. Known failures get a dialog: access denied, the listed login error numbers
    ''' (with a special text when the password must be changed), and a missing server. Those paths
    ''' leave through Exit Try and skip the exception logging; any other error is logged with no
    ''' dialog. Either way the result is False.
    ''' </summary>
    Public Function isValidLogin(ByRef strServer As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrust As String) As Boolean
        Const EXMNAME As String = "isValidLogin"
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " In")
        Dim blnReturn As Boolean = False
        Dim strConnString As String
        Dim inConn As ADODB.Connection

        strConnString = GetConnectionString(strServer, strUser, strPass, strTrust)
        inConn = New ADODB.Connection
        inConn.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Try
            inConn.Open(strConnString)
            inConn.Close()
            blnReturn = True
            My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " Out")
        Catch ex As Exception
            If ex.Message.Contains("Access is denied") = True Then
                MessageBox.Show("Please check access rights to the selected folder or Remove the Read-only property of folder", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Try
            ElseIf Err.Number = -2147467259 Or Err.Number = -2147217843 Or Err.Number = -2147217871 Then

                'Invalid login error handling
                '-2147217843 = SQL Login Failure
                '-2147217871 = Login failed, not associated with a trusted SQL Server connection
                Dim strErrorMsg As String
                strErrorMsg = String.Empty
                If ex.Message.Contains("Reason: The password of the account must be changed") = True Then
                    strErrorMsg = "The password needs to be changed for the User hence login failed. Password can be changed using tools like SQL Server Management Studio. Please try connecting to the Database again after changing the User Password."
                Else
                    ' FormatErrorMessage strips the leading "[...]" source tags so the dialog
                    ' shows only the server's message text.
                    strErrorMsg = FormatErrorMessage(ex.Message)
                End If
                MessageBox.Show(strErrorMsg, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Try
            ElseIf ex.Message.Contains("SQL Server does not exist or access denied") = True Then
                'invalid server name
                MessageBox.Show("SQL Server does not exist or access denied ", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Try
            End If

            My.Application.Log.WriteException(Err.GetException)
            My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " : " & ex.Message)
        End Try

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " Out")
        If Not inConn Is Nothing Then
            inConn = Nothing
        End If

        Return blnReturn
    End Function

    ''' <summary>
    ''' Returns a connection string that opened successfully. The first Open uses the input as
    ''' given; if it fails with error -2147467259, OLE DB keywords are rewritten to ODBC ones and
    ''' the GoTo tries Open again. Because the handler is still active when that second Open runs, a
    ''' second failure goes to the caller instead of looping here. Any other first error is logged
    ''' and the function returns Nothing.
    ''' </summary>
    Public Function getProperConnectionString(ByVal strConn_in As String) As String
        Const EXMNAME As String = "clsCommon::getProperConnectionString "

        On Error GoTo ErrHandler
        If strProvider Is Nothing Then
            strProvider = GetDriverConnectionString()
        End If
        Dim tmpConn As New ADODB.Connection
ErrorRoutine:
        ' ErrorRoutine is both the first attempt and the retry target after the rewrite in
        ' ErrHandler.
        tmpConn.Open(strConn_in)
        tmpConn.Close()
        tmpConn = Nothing
        getProperConnectionString = strConn_in
        Exit Function

ErrHandler:
        Select Case Err.Number
            Case -2147467259    ' VB Error Number for -2147217843 SQL Invalid Login
                My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & "-2147467259" & Err.Description)
                ' Each replacement needs a leading ";" so only whole keys are changed. Example:
                ' "Provider=SQLOLEDB;Data Source=H;User ID=u;Password=p" becomes strProvider
                ' followed by "Server=H;Uid=u;Pwd=p"; the ";" that ends strProvider lets ";Data
                ' Source=" match.
                strConn_in = strConn_in.Replace("Provider=SQLOLEDB;", strProvider)
                strConn_in = strConn_in.Replace(";Password=", ";Pwd=")
                strConn_in = strConn_in.Replace(";User ID=", ";Uid=")
                strConn_in = strConn_in.Replace(";Initial Catalog=", ";Database=")
                strConn_in = strConn_in.Replace(";Data Source=", ";Server=")
                GoTo ErrorRoutine
            Case Else
                My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & "***************" & "ERROR" & "::" & EXMNAME & " " & Err.Description & Err.Number & Err.Source)
        End Select
    End Function

    ''' <summary>
    ''' Validates a new database name and shows a dialog for the first rule broken: an empty or
    ''' all-whitespace name, one of the listed special characters, a fixed system name, or the
    ''' ReportServer pair of this server's instance (plain on the default instance,
    ''' "$&lt;instance&gt;" on a named one). Returns True only when every check passes; an exception
    ''' is logged and gives the Boolean default, False.
    ''' </summary>
    Public Function IsValidDBName(ByVal strDBName As String, ByVal strServer As String) As Boolean
        Const EXMNAME As String = "IsValidDBName"
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " In")
        Dim strInstanceName As String

        strInstanceName = GetInstanceName(strServer)
        Try
            ' Trim makes a name of only spaces count as empty; the later checks use the name as
            ' typed.
            If Trim(strDBName) = String.Empty Then
                MessageBox.Show("A database name cannot consist of all whitespace characters", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                IsValidDBName = False
            ElseIf strDBName.Contains("(") Or strDBName.Contains("/") Or strDBName.Contains("*") Or strDBName.Contains("?") Or strDBName.Contains("""") Or strDBName.Contains(":") Or strDBName.Contains("|") Or strDBName.Contains("\") Or strDBName.Contains("<") Or strDBName.Contains(">") Or strDBName.Contains("{") Or strDBName.Contains(")") Or strDBName.Contains("'") Then

                MessageBox.Show("Database name cannot contain special characters like * , ' /  ? < > { } \ | ( )etc)", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                IsValidDBName = False

            ElseIf Regex.IsMatch(strDBName, "^(master|model|msdb|pubs|tempdb|Northwind|Resource|Distribution)$", RegexOptions.IgnoreCase) Then
                MessageBox.Show("System database name '" & Trim(strDBName) & "' is not allowed. Please enter valid database name." & vbCrLf, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                IsValidDBName = False
            ElseIf IsDefaultInstance(strInstanceName) And (UCase("ReportServer") = UCase(strDBName) Or UCase("ReportServerTempDB") = UCase(strDBName)) Then
                MessageBox.Show("System database name '" & Trim(strDBName) & "' is not allowed. Please enter valid database name." & vbCrLf, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                IsValidDBName = False

            ElseIf (Not IsDefaultInstance(strInstanceName)) And (UCase("ReportServer$" & strInstanceName) = UCase(strDBName) Or UCase("ReportServer$" & strInstanceName & "TempDB") = UCase(strDBName)) Then
                MessageBox.Show("System database name '" & Trim(strDBName) & "' is not allowed. Please enter valid database name." & vbCrLf, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                IsValidDBName = False
            Else
                IsValidDBName = True
            End If

        Catch ex As Exception
            My.Application.Log.WriteException(Err.GetException)
        End Try
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " Out")
    End Function

    ''' <summary>
    ''' Runs a lookup of an enabled SQL login with this user name and closes the result if it
    ''' opened. The return value does not depend on the rows found: the function returns True
    ''' whenever it gets to the end, and there is no local error handler, so errors raised here go
    ''' to the caller.
    ''' </summary>
    Public Function GetUserPrevilage(ByRef strServer As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrust As String) As Boolean
        Const EXMNAME As String = "GetUserPrevilage"
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " In")

        Dim strConnString As String
        Dim strQuery As String
        Dim rsDbExists As ADODB.Recordset

        strConnString = GetConnectionString(strServer, strUser, strPass, strTrust)
        rsDbExists = New ADODB.Recordset

        ' type 'S' selects SQL logins and is_disabled = 0 keeps only enabled ones; the user name
        ' is a string literal with "'" doubled.
        strQuery = "select principal_id from sys.server_principals where type='s' and is_disabled =0 and name='" & _
                    Replace(strUser, "'", "''") & "'"

        rsDbExists = ExecuteSQLQuery(strQuery, strConnString, True)

        If rsDbExists.State > 0 Then
            rsDbExists.MoveFirst()
            rsDbExists.Close()
        End If

        GetUserPrevilage = True

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & EXMNAME & " Out")
    End Function


    ''' <summary>
    ''' Returns the part after the first "\" in a server name, or "MSSQLSERVER" when there is none.
    ''' Examples: "HOST\SALES" gives "SALES", ".\SQLEXPRESS" gives "SQLEXPRESS", "HOST" and
    ''' "HOST,1433" give "MSSQLSERVER", and "HOST\A\B" gives "A". Every instance-dependent rule in
    ''' this class relies on this result.
    ''' </summary>
    Public Function GetInstanceName(ByVal server As String) As String
        Dim strInstanceName As String = ""
        Dim strTokens() As String
        Dim intSplitTokensCount As Integer

        strTokens = server.Split("\")
        intSplitTokensCount = strTokens.GetLength(0)

        If intSplitTokensCount > 1 Then
            strInstanceName = strTokens(1)
        Else
            strInstanceName = "MSSQLSERVER"
        End If

        Return strInstanceName

    End Function

    ''' <summary>
    ''' Builds the ODBC string used by every database method here, prefixing the cached driver text.
    ''' Example: driver "Driver={SQL Server};", server " HOST\SALES " and trust "Yes" give
    ''' "Driver={SQL Server};Server=HOST\SALES;Trusted_Connection=Yes;". Any other trust value, such
    ''' as "No" or "yes", gives "...;Uid=&lt;user&gt;;Pwd=&lt;password&gt;;" with each value
    ''' trimmed. No database is named, so connections start in the login's default database.
    ''' </summary>
    Public Function GetConnectionString(ByRef strServer As String, ByRef strUser As String, ByRef strPass As String, ByRef strTrust As String) As String

        Dim strConnection As String
        strConnection = ""

        If strProvider Is Nothing Then
            strProvider = GetDriverConnectionString()
        End If

        If (strTrust = YES) Then
            strConnection = strProvider & "Server=" & Trim(strServer) & ";" & "Trusted_Connection=" & Trim(strTrust) & ";"
        Else
            strConnection = strProvider & "Server=" & Trim(strServer) & ";" & "Uid=" & Trim(strUser) & ";Pwd=" & Trim(strPass) & ";"
        End If

        Return strConnection ''Returning Connection String
    End Function


    ''' <summary>
    ''' Returns 0, 1 or 2 from a single number built out of the OS version, as the comment below
    ''' describes; any error returns 0.
    ''' </summary>
    Public Function GetOperatingSystemType() As Integer

        '    Overview        :   Function that gets the Operating System type from its version
        '    Outputs         :   Integer (0 = older OS; 1 = 606002 to 609999; 2 = 610000 and later)

        Dim intPatchVersion, intMajorVersion, intMinorVersion, intRevision As Integer
        ' intVal starts at 0 so an error before the comparison still returns a defined value
        ' through ErrorRoutine.
        Dim lngVersion As Long = 0
        Dim intVal As Integer = 0
        On Error GoTo ErrHandler
        intMajorVersion = System.Environment.OSVersion.Version.Major
        intMinorVersion = System.Environment.OSVersion.Version.Minor
        intPatchVersion = System.Environment.OSVersion.Version.Build
        intRevision = System.Environment.OSVersion.Version.Revision
        ' Worked values: version 6.0 build 6002 gives 600000 + 0 + 6002 = 606002, type 1; 6.1
        ' build 7601 gives 600000 + 10000 + 7601 = 617601, type 2; 10.0 build 19045 gives 1019045,
        ' type 2. Revision is read but plays no part in the number.
        lngVersion = CLng(intMajorVersion * 100000 + intMinorVersion * 10000 + intPatchVersion)
        If lngVersion < 606002 Then
            intVal = 0
        ElseIf lngVersion < 610000 Then
            intVal = 1
        Else
            intVal = 2
        End If
ErrorRoutine:
        GetOperatingSystemType = intVal
        Exit Function
ErrHandler:
        GoTo ErrorRoutine
    End Function

    ''' <summary>
    ''' Runs one statement on a new client-cursor ADODB connection and returns the recordset. It
    ''' never throws: any failure sets bIsfailed to True, is logged, and, unless bSilent is set, may
    ''' show a dialog when bShowValidation allows. Callers tell failure apart by bIsfailed or by the
    ''' returned recordset being closed (State 0). Statements that return no rows, such as BACKUP,
    ''' RESTORE or DROP, also leave it closed, so those callers check only bIsfailed. The caller's
    ''' bIsfailed is never reset here, so callers set it to False first.
    ''' </summary>
    Private Function ExecuteSQLQuery(ByVal strQuery As String, ByVal strConn As String, Optional bShowValidation As Boolean = True, Optional ByRef bIsfailed As Boolean = False, Optional ByVal bSilent As Boolean = False) As ADODB.Recordset
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & "ExecuteSQLQuery In")
        Dim rsQuery As ADODB.Recordset
        Dim strConnection As String

        ' Only the logged copy is masked; the connection below uses strConn unchanged.
        strConnection = ReplacePasswordWithStarInConnString(strConn)
        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & strConnection)

        rsQuery = New ADODB.Recordset
        rsQuery.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Cursor.Current = Cursors.WaitCursor

        Try
            Dim tmpConn As ADODB.Connection
            Dim tmpRs As ADODB.Recordset
            ' The recordset was just created, so it is still closed here and this check does
            ' nothing on the first pass.
            If rsQuery.State > 0 Then
                rsQuery.Close()
            End If
            tmpConn = New ADODB.Connection
            tmpRs = New ADODB.Recordset
            tmpConn.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            tmpConn.ConnectionString = strConn
            tmpConn.Open()
            ' Set after Open and before the statement runs, allowing long statements such as
            ' backup and restore up to 600 seconds.
            tmpConn.CommandTimeout = 600 '600 Seconds

            rsQuery.Open(strQuery, tmpConn)
            ' Only the local reference is dropped; the connection is not closed here.
            If Not tmpConn Is Nothing Then
                tmpConn = Nothing
            End If

        Catch ex As Exception
            bIsfailed = True
            My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & Err.Number.ToString() & " " & Err.Description & " " & ex.Message, TraceEventType.Error)
            ' bSilent stops after logging, before any dialog, while bIsfailed has already been
            ' set.
            If bSilent Then
                Exit Try
            End If
            If ex.Message.Contains("Access is denied") = True Then
                If bShowValidation Then
                    MessageBox.Show("Please check access rights to the selected folder or Remove the Read-only property of folder", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            ElseIf ex.Message.Contains("Too many backup devices specified for backup or restore") = True Or ex.Message.Contains("cannot restore or upgrade this database") = True Or ex.Message.Contains("SQL Server cannot process this media family") = True Then
                If bShowValidation Then
                    MessageBox.Show("Restoring Database cannot be done from higher to lower SQL version", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            ElseIf ex.Message.Contains("Data source name not found") = True Then
                ' A missing DSN is a failure with no dialog.
                Exit Try
            ElseIf Err.Number = -2147467259 Or Err.Number = -2147217843 Or Err.Number = -2147217871 Or Err.Number = -2147217900 Then
                '-2147217843 = SQL Login Failure
                '-2147217871 = Login failed, not associated with a trusted SQL Server connection
                If bShowValidation Then
                    Dim strErrorMsg As String
                    strErrorMsg = String.Empty
                    If ex.Message.Contains("Reason: The password of the account must be changed") = True Then
                        strErrorMsg = "The password needs to be changed for the User hence login failed. Password can be changed using tools like SQL Server Management Studio. Please try connecting to the Database again after changing the User Password."
                    Else
                        strErrorMsg = FormatErrorMessage(ex.Message)
                    End If
                    MessageBox.Show(strErrorMsg, UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try

        My.Application.Log.WriteEntry(Now.ToString() & "  ::  " & "ExecuteSQLQuery Out")
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Return rsQuery
    End Function

    ''' <summary>
    ''' Returns the driver prefix for connection strings: "ODBC Driver 11 for SQL Server" for OS
    ''' type 1, "ODBC Driver 13 for SQL Server" for type 2, and the older "SQL Server" driver
    ''' otherwise or on any error. Each result ends in ";" so GetConnectionString can append
    ''' "Server=" directly.
    ''' </summary>
    Public Function GetDriverConnectionString() As String
        '    Overview        :   Function that returns connection string based on Operating System Version
        '    Inputs          :   None
        '    Outputs         :   String (Corresponding ODBC driver for SQL Server)
        Dim intOperatingSystemType As Integer
        Dim strDriverConnectionString As String = "Driver={SQL Server};"
        On Error GoTo ErrorHandler
        intOperatingSystemType = GetOperatingSystemType()

        If intOperatingSystemType = 1 Then
            strDriverConnectionString = "Driver={ODBC Driver 11 for SQL Server};"
        ElseIf intOperatingSystemType = 2 Then
            strDriverConnectionString = "Driver={ODBC Driver 13 for SQL Server};"
        End If

ErrorRoutine:
        GetDriverConnectionString = strDriverConnectionString
        Exit Function
ErrorHandler:
        GoTo ErrorRoutine
    End Function

    ''' <summary>
    ''' Sets the driver name and DLL path matching the same OS type rule as
    ''' GetDriverConnectionString. bIs64Bit True selects the Syswow64 folder, otherwise System32,
    ''' both under the windir environment variable. Returns True once both outputs are set; an error
    ''' returns False with the outputs possibly unset.
    ''' </summary>
    Public Function GetDriverDetails(bIs64Bit As Boolean, ByRef strDriverPath As String, ByRef strDriverType As String) As Boolean
        On Error GoTo ErrHandler
        Dim intOperatingSystemType As Integer
        Dim strWINDIR As String
        Dim bReturn As Boolean = False
        strWINDIR = System.Environment.GetEnvironmentVariable("windir")
        intOperatingSystemType = GetOperatingSystemType()
        If intOperatingSystemType = 1 Then
            strDriverType = "ODBC Driver 11 for SQL Server"
            If bIs64Bit Then
                strDriverPath = strWINDIR + "\Syswow64\" + "msodbcsql11.dll"
            Else
                strDriverPath = strWINDIR + "\System32\" + "msodbcsql11.dll"
            End If
        ElseIf intOperatingSystemType = 2 Then
            strDriverType = "ODBC Driver 13 for SQL Server"
            If bIs64Bit Then
                strDriverPath = strWINDIR + "\Syswow64\" + "msodbcsql13.dll"
            Else
                strDriverPath = strWINDIR + "\System32\" + "msodbcsql13.dll"
            End If
        Else
            strDriverType = "SQL Server"
            If bIs64Bit Then
                strDriverPath = strWINDIR + "\Syswow64\" + "sqlsrv32.dll"
            Else
                strDriverPath = strWINDIR + "\System32\" + "sqlsrv32.dll"
            End If
        End If
        bReturn = True

ErrorRoutine:
        Return bReturn
ErrHandler:
        GoTo ErrorRoutine
    End Function

    ''' <summary>
    ''' Strips leading "[...]" tags from an error message and returns the rest; Nothing gives "".
    ''' Example: "[A][B][C]Login failed." gives "Login failed.". The loop stops before removing a
    ''' tag that is the whole remaining text, so "[A][B]" gives "[B]" rather than an empty string.
    ''' Text after the last tag is not trimmed again, so a leading space there is kept.
    ''' </summary>
    Public Function FormatErrorMessage(ByVal strMsg As String) As String

        On Error GoTo ErrHandler

        Dim strMsgTemp As String = ""
        Dim iLen As Integer
        Dim iIndexEnd As Integer

        If strMsg Is Nothing Then
        Else
            strMsgTemp = Trim(strMsg)
            Do
                iLen = strMsgTemp.Length
                If iLen = 0 Then Exit Do
                ' Only a "[" at the very start counts; a bracket later in the text ends the
                ' stripping.
                If strMsgTemp(0) <> "[" Then Exit Do

                iIndexEnd = strMsgTemp.IndexOf("]")
                ' Stops when there is no closing "]" or when the "]" is the last character, so the
                ' result is never reduced to nothing.
                If iIndexEnd = -1 Or iLen = (iIndexEnd + 1) Then Exit Do

                strMsgTemp = strMsgTemp.Substring(iIndexEnd + 1)
            Loop
        End If

ErrorRoutine:
        FormatErrorMessage = strMsgTemp
        Exit Function

ErrHandler:
        ' On any error the whole trimmed input is returned unchanged.
        strMsgTemp = Trim(strMsg)
        GoTo ErrorRoutine

    End Function

End Class
