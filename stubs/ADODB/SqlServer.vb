' Stand-in for Microsoft SQL Server (not to be had here), reached in process by the ADODB stand-in
' and by the sqlcmd stand-in. It answers the statements the program sends; every database of an
' instance is a SQLite file, and the SQL work is handed on to SQLite (Mono.Data.Sqlite).
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports Mono.Data.Sqlite

Namespace SqlServerStandIn

    ''' <summary>
    ''' The layout of the installed instances, shared with InstallationUtil and stubs/env.sh. Under
    ''' HKLM\SOFTWARE\Microsoft\Microsoft SQL Server: the value InstalledInstances lists the
    ''' instance names; "Instance Names\SQL" maps each name to its id; "&lt;id&gt;\Setup" holds
    ''' SQLDataRoot (the data folder), Edition (with "(64-bit)" on a 64-bit instance) and TcpPort;
    ''' "&lt;id&gt;\Tools\ClientSetup" holds Path, the folder of sqlcmd.exe. In the data folder
    ''' master.mdf holds sysdatabases (name, filename) and syslogins (name, password, sysadmin); a
    ''' database holds sysusers (name, role), the logins that may use it and their roles (such as
    ''' db_datareader), and sysfiles (name, type), its logical file names.
    ''' </summary>
    Public Module Layout
        Public Const REGPATH_SQLSERVER As String = "SOFTWARE\Microsoft\Microsoft SQL Server"

        ''' <summary>
        ''' The Setup key of an installed instance, or Nothing.
        ''' </summary>
        Public Function InstanceSetup(ByVal instanceName As String) As RegistryKey
            For Each name As String In InstalledInstances()
                If String.Equals(name, instanceName, StringComparison.OrdinalIgnoreCase) Then
                    Dim id = Registry.LocalMachine.OpenSubKey(REGPATH_SQLSERVER & "\Instance Names\SQL")?.GetValue(name)
                    If id IsNot Nothing Then Return Registry.LocalMachine.OpenSubKey(REGPATH_SQLSERVER & "\" & id & "\Setup")
                End If
            Next
            Return Nothing
        End Function

        Public Function InstalledInstances() As String()
            Dim value = Registry.LocalMachine.OpenSubKey(REGPATH_SQLSERVER)?.GetValue("InstalledInstances")
            If TypeOf value Is String() Then Return value
            Return Split(If(CStr(value), ""), ",").Where(Function(n) n <> "").ToArray()
        End Function
    End Module

    Public Class Server
        Friend Const E_FAIL As Integer = -2147467259
        Private Const E_LOGIN As Integer = -2147217843
        Private Const PREFIX As String = "[Microsoft][ODBC SQL Server Driver][SQL Server]"

        Friend Shared Function Failure(ByVal message As String) As COMException
            Return New COMException(PREFIX & message, E_FAIL)
        End Function

        ''' <summary>
        ''' Logs in as the connection string says and opens its database (master when it names none).
        ''' </summary>
        Public Shared Function Connect(ByVal connectionString As String) As Session
            Dim keys As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each m As Match In Regex.Matches(connectionString, "\s*([^=;]+?)\s*=\s*(\{[^}]*\}|[^;]*)")
                keys(m.Groups(1).Value) = m.Groups(2).Value.Trim().TrimStart("{"c).TrimEnd("}"c)
            Next
            Dim key = Function(k As String) If(keys.ContainsKey(k), keys(k), "")
            Dim serverName = key("Server"), database = key("Database"), user = key("Uid")
            Dim trusted = LCase(key("Trusted_Connection")) = "yes"
            If key("DSN") <> "" Then
                Dim details = Registry.LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI\" & key("DSN"))
                If details Is Nothing Then Throw New COMException("[Microsoft][ODBC Driver Manager] Data source name not found and no default driver specified", E_FAIL)
                If serverName = "" Then serverName = CStr(details.GetValue("Server", ""))
                If database = "" Then database = CStr(details.GetValue("Database", ""))
                If user = "" AndAlso key("Trusted_Connection") = "" Then trusted = LCase(CStr(details.GetValue("Trusted_Connection", ""))) = "yes"
            End If

            Dim setup = FindInstance(serverName)
            If setup Is Nothing Then Throw New COMException("[Microsoft][ODBC SQL Server Driver][DBNETLIB]SQL Server does not exist or access denied.", E_FAIL)
            Dim dataRoot = Session.Local(CStr(setup.GetValue("SQLDataRoot", "")))
            Dim login = If(trusted, Environment.UserName, user)
            Dim sysadmin As Object
            Using master = Session.OpenFile(Path.Combine(dataRoot, "master.mdf"))
                Dim cmd = master.CreateCommand()
                cmd.CommandText = "SELECT sysadmin FROM syslogins WHERE name = ? COLLATE NOCASE" & If(trusted, "", " AND password = ?")
                cmd.Parameters.Add(New SqliteParameter With {.Value = login})
                If Not trusted Then cmd.Parameters.Add(New SqliteParameter With {.Value = key("Pwd")})
                sysadmin = cmd.ExecuteScalar()
            End Using
            If sysadmin Is Nothing Then Throw New COMException(PREFIX & "Login failed for user '" & login & "'.", E_LOGIN)
            Return New Session(dataRoot, CStr(setup.GetValue("Edition", "")), login, CLng(sysadmin) <> 0, If(database = "", "master", database))
        End Function

        ''' <summary>
        ''' HOST, HOST\INSTANCE or HOST,PORT, where HOST is this machine: the instance's Setup key.
        ''' </summary>
        Private Shared Function FindInstance(ByVal serverName As String) As RegistryKey
            Dim m = Regex.Match(serverName.Trim(), "^([^\\,]+)(?:\\([^,]+))?(?:,(\d+))?$")
            If Not m.Success Then Return Nothing
            Dim host = LCase(m.Groups(1).Value.Trim())
            ' Only this machine is served here. Any other host gives the "does not exist" failure,
            ' while SQL Server is reached over the network.
            If host <> LCase(Environment.MachineName) AndAlso host <> "localhost" AndAlso host <> "." AndAlso host <> "(local)" Then Return Nothing
            If m.Groups(3).Success Then
                For Each name In InstalledInstances()
                    Dim setup = InstanceSetup(name)
                    If setup IsNot Nothing AndAlso CStr(setup.GetValue("TcpPort", "")) = m.Groups(3).Value Then Return setup
                Next
                Return Nothing
            End If
            Return InstanceSetup(If(m.Groups(2).Success, m.Groups(2).Value, "MSSQLSERVER"))
        End Function
    End Class

    ''' <summary>
    ''' One login's connection to one database of an instance.
    ''' </summary>
    Public Class Session
        Private ReadOnly DataRoot, Edition, Login, Database As String
        Private ReadOnly SysAdmin As Boolean
        Private ReadOnly Conn As SqliteConnection

        Friend Sub New(ByVal dataRoot As String, ByVal edition As String, ByVal login As String, ByVal sysAdmin As Boolean, ByVal database As String)
            Me.DataRoot = dataRoot
            Me.Edition = edition
            Me.Login = login
            Me.SysAdmin = sysAdmin
            Me.Database = database
            Dim file = DatabaseFile(database)
            If file IsNot Nothing Then Conn = OpenFile(file)
            If file Is Nothing OrElse Not (sysAdmin OrElse IsMaster() OrElse HasRole("%")) Then
                Conn?.Close()
                Throw Server.Failure("Cannot open database """ & database & """ requested by the login. The login failed.")
            End If
            If Not IsMaster() Then Run(Conn, "ATTACH DATABASE ? AS master", MasterFile())
            Run(Conn, "CREATE TEMP VIEW sysobjects AS SELECT name, CASE type WHEN 'table' THEN 'U' ELSE 'V' END AS xtype FROM main.sqlite_master WHERE type IN ('table', 'view')")
        End Sub

        Friend Shared Function Local(ByVal filePath As String) As String
            Return filePath.Replace("\"c, Path.DirectorySeparatorChar)
        End Function

        Friend Shared Function OpenFile(ByVal file As String) As SqliteConnection
            Dim c As New SqliteConnection("Data Source=" & file & ";Version=3;")
            c.Open()
            Return c
        End Function

        Private Shared Function Run(ByVal c As SqliteConnection, ByVal sql As String, ParamArray values() As Object) As Object
            Dim cmd = c.CreateCommand()
            cmd.CommandText = sql
            For Each v In values
                cmd.Parameters.Add(New SqliteParameter With {.Value = v})
            Next
            Return cmd.ExecuteScalar()
        End Function

        Private Function IsMaster() As Boolean
            Return String.Equals(Database, "master", StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function MasterFile() As String
            Return Path.Combine(DataRoot, "master.mdf")
        End Function

        ''' <summary>
        ''' Whether the login is a user of the database with a role that matches (LIKE) the pattern.
        ''' </summary>
        Private Function HasRole(ByVal role As String) As Boolean
            Return Run(Conn, "SELECT COUNT(*) FROM main.sqlite_master WHERE name = 'sysusers'") > 0 AndAlso Run(Conn, "SELECT COUNT(*) FROM main.sysusers WHERE name = ? COLLATE NOCASE AND role LIKE ?", Login, role) > 0
        End Function

        ''' <summary>
        ''' The file of a database of this instance, or Nothing.
        ''' </summary>
        Private Function DatabaseFile(ByVal name As String) As String
            Using master = OpenFile(MasterFile())
                Dim file = Run(master, "SELECT filename FROM sysdatabases WHERE name = ? COLLATE NOCASE", name)
                Return If(file Is Nothing, Nothing, Local(CStr(file)))
            End Using
        End Function

        Public Sub Close()
            Conn.Close()
        End Sub

        ''' <summary>
        ''' Runs one statement, or a batch of them; gives the rows of the first that returns rows, or
        ''' Nothing when none does.
        ''' </summary>
        Public Function Execute(ByVal sql As String, ByVal values As IList(Of Object)) As DataTable
            Try
                Return Dispatch(sql.Trim().TrimEnd(";"c).Trim(), values)
            Catch ex As COMException
                Throw
            Catch ex As Exception
                Throw Server.Failure(ex.Message)
            End Try
        End Function

        Private Const NAME_PART As String = "\[((?:[^\]]|\]\])+)\]"
        Private Const TEXT_PART As String = "N?'((?:[^']|'')*)'"

        Private Function Dispatch(ByVal sql As String, ByVal values As IList(Of Object)) As DataTable
            Dim o = RegexOptions.IgnoreCase Or RegexOptions.Singleline
            Dim m = Regex.Match(sql, "^BACKUP\s+DATABASE\s+" & NAME_PART & "\s+TO\s+DISK\s*=\s*" & TEXT_PART, o)
            If m.Success Then Return Backup(Unquote(m, 1), Unquote(m, 2))
            m = Regex.Match(sql, "^RESTORE\s+FILELISTONLY\s+FROM\s+DISK\s*=\s*" & TEXT_PART & "$", o)
            If m.Success Then Return FileList(Unquote(m, 1))
            m = Regex.Match(sql, "^RESTORE\s+DATABASE\s+" & NAME_PART & "\s+FROM\s+DISK\s*=\s*" & TEXT_PART & "(.*)$", o)
            If m.Success Then Return Restore(Unquote(m, 1), Unquote(m, 2), m.Groups(3).Value)
            m = Regex.Match(sql, "^DROP\s+DATABASE\s+" & NAME_PART & "$", o)
            If m.Success Then Return Drop(Unquote(m, 1))
            m = Regex.Match(sql, "^EXEC\s+sp_dbcmptlevel\s+" & TEXT_PART & "\s*,\s*\d+$", o)
            If m.Success Then
                ' This only checks that the database exists and changes nothing, while SQL Server
                ' sets or reports the compatibility level.
                If DatabaseFile(Unquote(m, 1)) Is Nothing Then Throw Server.Failure("The database '" & Unquote(m, 1) & "' does not exist. Supply a valid database name.")
                Return Nothing
            End If

            ' Every role name is answered by the sysadmin flag alone, while SQL Server checks
            ' membership of the role that is named.
            sql = Regex.Replace(sql, "IS_SRVROLEMEMBER\s*\(\s*N?'[^']*'\s*\)", If(SysAdmin, "1", "0"), o)
            ' The role name is used as a LIKE pattern, and a role that does not exist gives 0,
            ' while SQL Server matches the exact name and gives NULL for an invalid role.
            sql = Regex.Replace(sql, "IS_MEMBER\s*\(\s*N?'([^']*)'\s*\)", Function(r) If(SysAdmin OrElse HasRole(r.Groups(1).Value), "1", "0"), o)
            sql = Regex.Replace(sql, "SERVERPROPERTY\s*\(\s*N?'edition'\s*\)", "'" & Edition.Replace("'", "''") & "'", o)
            sql = Regex.Replace(sql, "\bmaster\.dbo\.", If(IsMaster(), "", "master."), o)
            sql = Regex.Replace(sql, "\bdbo\.", "", o)
            sql = Regex.Replace(sql, "\bN'", "'")
            Dim cmd = Conn.CreateCommand()
            cmd.CommandText = sql
            For Each v In If(values, New List(Of Object))
                cmd.Parameters.Add(New SqliteParameter With {.Value = v})
            Next
            Dim result As DataTable = Nothing
            Using reader = cmd.ExecuteReader()
                Do
                    If result Is Nothing AndAlso reader.FieldCount > 0 Then
                        result = New DataTable
                        For i = 0 To reader.FieldCount - 1
                            Dim name = reader.GetName(i)
                            result.Columns.Add(If(name = "" OrElse result.Columns.Contains(name), "Column" & i, name), GetType(Object))
                        Next
                        While reader.Read()
                            Dim row(reader.FieldCount - 1) As Object
                            reader.GetValues(row)
                            result.Rows.Add(row)
                        End While
                    End If
                Loop While reader.NextResult()
            End Using
            Return result
        End Function

        Private Shared Function Unquote(ByVal m As Match, ByVal group As Integer) As String
            Return m.Groups(group).Value.Replace("]]", "]").Replace("''", "'")
        End Function

        Private Sub RequireSysAdmin(ByVal statement As String)
            If Not SysAdmin Then Throw Server.Failure(statement & " permission denied in database '" & Database & "'.")
        End Sub

        Private Function Backup(ByVal name As String, ByVal target As String) As DataTable
            RequireSysAdmin("BACKUP DATABASE")
            Dim file = DatabaseFile(name)
            If file Is Nothing Then Throw Server.Failure("Could not locate entry in sysdatabases for database '" & name & "'. No entry found with that name.")
            Using c = OpenFile(file)
                ' The sysfiles table is written into the live database file itself before copying,
                ' so the database gains this table, unlike a SQL Server backup.
                Run(c, "CREATE TABLE IF NOT EXISTS sysfiles (name TEXT, type INTEGER)")
                If Run(c, "SELECT COUNT(*) FROM sysfiles") = 0 Then Run(c, "INSERT INTO sysfiles VALUES (?, 0), (?, 1)", name, name & "_log")
            End Using
            Try
                ' An existing backup file is replaced, while SQL Server by default (NOINIT)
                ' appends a new backup set to the media.
                IO.File.Copy(file, Local(target), True)
            Catch ex As IOException
                Throw Server.Failure("Cannot open backup device '" & target & "'. Operating system error: " & ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' The logical file names of a backup, data first.
        ''' </summary>
        Private Shared Function BackupFileNames(ByVal backupFile As String) As List(Of String)
            If Not IO.File.Exists(Local(backupFile)) Then Throw Server.Failure("Cannot open backup device '" & backupFile & "'. Operating system error 2(The system cannot find the file specified.).")
            Dim names As New List(Of String)
            Try
                Using c = OpenFile(Local(backupFile))
                    Dim cmd = c.CreateCommand()
                    cmd.CommandText = "SELECT name FROM sysfiles ORDER BY type"
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            names.Add(reader.GetString(0))
                        End While
                    End Using
                End Using
            Catch ex As SqliteException
            End Try
            If names.Count < 2 Then Throw Server.Failure("The media family on device '" & backupFile & "' is incorrectly formed. SQL Server cannot process this media family.")
            Return names
        End Function

        Private Shared Function FileList(ByVal backupFile As String) As DataTable
            Dim result As New DataTable
            ' Only LogicalName and Type are returned, while SQL Server's RESTORE FILELISTONLY
            ' returns many more columns, such as PhysicalName and Size.
            result.Columns.Add("LogicalName")
            result.Columns.Add("Type")
            Dim names = BackupFileNames(backupFile)
            result.Rows.Add(names(0), "D")
            result.Rows.Add(names(1), "L")
            Return result
        End Function

        Private Function Restore(ByVal name As String, ByVal backupFile As String, ByVal options As String) As DataTable
            RequireSysAdmin("CREATE DATABASE")
            ' An existing database is always refused, and options other than MOVE, such as
            ' REPLACE, are ignored. SQL Server allows the restore with REPLACE.
            If DatabaseFile(name) IsNot Nothing Then Throw Server.Failure("The backup set holds a backup of a database other than the existing '" & name & "' database.")
            Dim names = BackupFileNames(backupFile)
            ' Files without a MOVE go to the data folder under the database's name, while SQL
            ' Server uses the physical paths recorded in the backup.
            Dim targets As New List(Of String) From {Path.Combine(DataRoot, name & ".mdf"), Path.Combine(DataRoot, name & "_log.ldf")}
            For Each move As Match In Regex.Matches(options, "MOVE\s+" & TEXT_PART & "\s+TO\s+" & TEXT_PART, RegexOptions.IgnoreCase)
                Dim index = names.IndexOf(Unquote(move, 1))
                If index < 0 Then Throw Server.Failure("Logical file '" & Unquote(move, 1) & "' is not part of database '" & name & "'. Use RESTORE FILELISTONLY to list the logical file names.")
                targets(index) = Local(Unquote(move, 2))
            Next
            IO.File.Copy(Local(backupFile), targets(0))
            IO.File.WriteAllBytes(targets(1), New Byte() {})
            Using master = OpenFile(MasterFile())
                Run(master, "INSERT INTO sysdatabases (name, filename) VALUES (?, ?)", name, targets(0))
            End Using
            Return Nothing
        End Function

        Private Function Drop(ByVal name As String) As DataTable
            RequireSysAdmin("DROP DATABASE")
            Dim file = DatabaseFile(name)
            If file Is Nothing OrElse String.Equals(name, "master", StringComparison.OrdinalIgnoreCase) Then Throw Server.Failure("Cannot drop the database '" & name & "', because it does not exist or you do not have permission.")
            Using master = OpenFile(MasterFile())
                Run(master, "DELETE FROM sysdatabases WHERE name = ? COLLATE NOCASE", name)
            End Using
            ' Only the data file is deleted, and there is no check for open sessions, while SQL
            ' Server refuses a database in use and removes its log files too.
            IO.File.Delete(file)
            Return Nothing
        End Function
    End Class

End Namespace
