Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

''' <summary>
''' The installation's own helpers that Form1 and ClsCommon call: the install path, the local SQL
''' Server instances (the layout is described in stubs/ADODB/SqlServer.vb), the login's rights,
''' the product's tables, the Users passwords and the DSN details.
''' </summary>
Module InstallationUtil
    Private Const REGPATH_INSTALLEDPATH As String = "SOFTWARE\NORVIBEX\Compass"
    Private Const REGPATH_LOCALSQLINSTANCE As String = "SOFTWARE\Microsoft\Microsoft SQL Server"
    Private Const REGPATH_ODBCINI As String = "Software\ODBC\ODBC.INI\"
    ''' <summary>
    ''' The tables the program reads from the product's databases.
    ''' </summary>
    Private ReadOnly REQUIRED_TABLES() As String = {"Users", "user_security_options", "Companies", "DealerFeatures"}
    Private Const ENCRYPTED_PREFIX As String = "ENC:"
    Private strMissingTables As String = ""

    Public Function GetCompass20InstallPath() As String
        Return CStr(Registry.LocalMachine.OpenSubKey(REGPATH_INSTALLEDPATH)?.GetValue("InstallPath", ""))
    End Function

    ''' <summary>
    ''' The installed instance names, comma-separated; "" when there is none.
    ''' </summary>
    Public Function GetLocalServer() As String
        Dim value = Registry.LocalMachine.OpenSubKey(REGPATH_LOCALSQLINSTANCE)?.GetValue("InstalledInstances")
        If TypeOf value Is String() Then Return Join(value, ",")
        Return If(CStr(value), "")
    End Function

    Private Function InstanceValue(ByVal instanceName As String, ByVal subKey As String, ByVal valueName As String) As String
        Dim id = Registry.LocalMachine.OpenSubKey(REGPATH_LOCALSQLINSTANCE & "\Instance Names\SQL")?.GetValue(instanceName)
        If id Is Nothing Then Return ""
        Return CStr(Registry.LocalMachine.OpenSubKey(REGPATH_LOCALSQLINSTANCE & "\" & id & "\" & subKey)?.GetValue(valueName, ""))
    End Function

    Public Function Is64BitInstance(ByVal instanceName As String) As Boolean
        Return InstanceValue(instanceName, "Setup", "Edition").Contains("64-bit")
    End Function

    Public Function GetServerDataPath(ByVal Instance As String) As String
        Return InstanceValue(Instance, "Setup", "SQLDataRoot")
    End Function

    Public Function GetServerToolPath(ByVal Instance As String) As String
        Return IO.Path.Combine(InstanceValue(Instance, "Tools\ClientSetup", "Path"), "sqlcmd.exe")
    End Function

    ''' <summary>
    ''' The rows of a query, each with its first columns; Nothing when the login or the query fails.
    ''' </summary>
    Private Function Query(ByVal strConnectionString As String, ByVal strQuery As String, ByVal iColumns As Integer) As List(Of Object())
        Try
            Dim conn As New ADODB.Connection
            conn.Open(strConnectionString)
            Dim rs = conn.Execute(strQuery)
            conn.Close()
            Dim rows As New List(Of Object())
            Do While rs.State = ADODB.ObjectStateEnum.adStateOpen AndAlso Not rs.EOF
                rows.Add(Enumerable.Range(0, iColumns).Select(Function(i) rs.Fields(i).Value).ToArray())
                rs.MoveNext()
            Loop
            Return rows
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now.ToString & "  ::  InstallationUtil :: " & ex.Message, TraceEventType.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 1 when the login may create, restore and drop databases on the server.
    ''' </summary>
    Public Function IsPrivilegedServer(ByVal strConnectionString As String) As Integer
        Dim rows = Query(strConnectionString, "SELECT IS_SRVROLEMEMBER('sysadmin')", 1)
        Return If(rows IsNot Nothing AndAlso rows.Count = 1 AndAlso CInt(rows(0)(0)) = 1, 1, 0)
    End Function

    ''' <summary>
    ''' 1 when the login can read and write the database that the connection string names.
    ''' </summary>
    Public Function IsPrivilegedClient(ByVal strConnectionString As String, ByVal strDBName As String) As Integer
        Dim rows = Query(strConnectionString, "SELECT IS_MEMBER('db_datareader'), IS_MEMBER('db_datawriter')", 2)
        Return If(rows IsNot Nothing AndAlso rows.Count = 1 AndAlso CInt(rows(0)(0)) = 1 AndAlso CInt(rows(0)(1)) = 1, 1, 0)
    End Function

    ''' <summary>
    ''' 1 when the database holds every table the product needs; GetMissingTables then names the
    ''' ones it lacks.
    ''' </summary>
    Public Function IsCompatibleDatabase(ByVal strServerName As String, ByVal strDBName As String, ByVal strUser As String, ByVal strPassword As String, ByVal bIsWindowsAuthentication As Boolean) As Integer
        Dim strConnectionString As String = New ClsCommon().GetConnectionString(strServerName, strUser, strPassword, If(bIsWindowsAuthentication, "Yes", "No")) & "Database=" & strDBName & ";"
        Dim rows = Query(strConnectionString, "SELECT name FROM sysobjects WHERE xtype = 'U'", 1)
        strMissingTables = ""
        If rows Is Nothing Then Return 0
        Dim tables = rows.Select(Function(r) CStr(r(0))).ToList()
        Dim missing = REQUIRED_TABLES.Where(Function(t) Not tables.Contains(t, StringComparer.OrdinalIgnoreCase)).ToArray()
        If missing.Length > 0 Then strMissingTables = "Missing tables: " & Join(missing, ", ")
        Return If(missing.Length = 0, 1, 0)
    End Function

    Public Function GetMissingTables() As String
        Return strMissingTables
    End Function

    ''' <summary>
    ''' Encrypts, or decrypts, the passwords of the Users table of the database the connection
    ''' string names. A password already in the asked form is left as it is. 1 on success.
    ''' </summary>
    Public Function EncryptDecryptUserPasswords(ByVal strConnectionString As String, ByVal bEncrypt As Boolean) As Integer
        Try
            Dim conn As New ADODB.Connection
            conn.Open(strConnectionString)
            Dim rs = conn.Execute("SELECT user_id, password FROM Users")
            Do While Not rs.EOF
                Dim value = rs.Fields(1).Value
                If Not IsDBNull(value) AndAlso bEncrypt <> CStr(value).StartsWith(ENCRYPTED_PREFIX) Then
                    Dim cmd As New ADODB.Command
                    cmd.ActiveConnection = conn
                    cmd.CommandText = "UPDATE Users SET password = ? WHERE user_id = ?"
                    cmd.Parameters.Append(cmd.CreateParameter("password", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, If(bEncrypt, Encrypt(value), Decrypt(value))))
                    cmd.Parameters.Append(cmd.CreateParameter("user_id", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, rs.Fields(0).Value))
                    cmd.Execute()
                End If
                rs.MoveNext()
            Loop
            conn.Close()
            Return 1
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now.ToString & "  ::  EncryptDecryptUserPasswords :: " & ex.Message, TraceEventType.Error)
            Return 0
        End Try
    End Function

    Private Function PasswordCipher() As SymmetricAlgorithm
        Dim key As New Rfc2898DeriveBytes("DatabaseManagementUtility", Encoding.ASCII.GetBytes("Users.password"), 1000)
        Dim cipher = Aes.Create()
        cipher.Key = key.GetBytes(32)
        cipher.IV = key.GetBytes(16)
        Return cipher
    End Function

    Private Function Encrypt(ByVal strPassword As String) As String
        Using cipher = PasswordCipher(), transform = cipher.CreateEncryptor()
            Dim bytes = Encoding.UTF8.GetBytes(strPassword)
            Return ENCRYPTED_PREFIX & Convert.ToBase64String(transform.TransformFinalBlock(bytes, 0, bytes.Length))
        End Using
    End Function

    Private Function Decrypt(ByVal strPassword As String) As String
        Using cipher = PasswordCipher(), transform = cipher.CreateDecryptor()
            Dim bytes = Convert.FromBase64String(strPassword.Substring(ENCRYPTED_PREFIX.Length))
            Return Encoding.UTF8.GetString(transform.TransformFinalBlock(bytes, 0, bytes.Length))
        End Using
    End Function

    Public Function SetDSNDetails(ByVal strDSN As String, ByVal strKey As String, ByVal strVal As String) As Boolean
        Registry.LocalMachine.CreateSubKey(REGPATH_ODBCINI & strDSN).SetValue(strKey, If(strVal, ""))
        Return True
    End Function

    Public Function GETDSNDetails(ByVal strDSN As String, ByVal strKey As String) As String
        Return CStr(Registry.LocalMachine.OpenSubKey(REGPATH_ODBCINI & strDSN)?.GetValue(strKey, ""))
    End Function

    ''' <summary>
    ''' The connection string with its password value replaced by stars, whatever the key's case.
    ''' </summary>
    Public Function ReplacePasswordWithStarInConnString(ByVal strConnectionString As String) As String
        Return Regex.Replace(strConnectionString, "(\b(?:pwd|password)\s*=)[^;]*", "$1*********", RegexOptions.IgnoreCase)
    End Function
End Module
