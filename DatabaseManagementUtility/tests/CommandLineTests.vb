''' <summary>
''' The command-line switches, each run as the program itself in a process of its own.
''' </summary>
Public Class CommandLineTests
    ''' <summary>
    ''' The registry key of the DSN named SQLCompass; StoredRegistryValue reads its values.
    ''' </summary>
    Private Const DSN_KEY As String = "Software\ODBC\ODBC.INI\SQLCompass"

    Public Sub New()
        ' Registry values that this process wrote reach the disk within three seconds; the program
        ' started next must not find them changing under it.
        Threading.Thread.Sleep(3500)
    End Sub

    ''' <summary>
    ''' Makes the given database active with the /s switch and the sa login. RunProgram returns the
    ''' exit code, and 0 means success. The other tests rely on it because they act on whichever
    ''' database is active.
    ''' </summary>
    Private Shared Sub ChangeActiveDatabase(ByVal database As String)
        Assert.Equal(0, RunProgram("/s", "/server=" & RunningForm.Server, "/database=" & database, "/userid=sa", "/pwd=" & RunningForm.SA_PASSWORD))
    End Sub

    <Fact>
    Public Sub ServerDatabaseUserAndPasswordChangeTheActiveDatabase()
        ChangeActiveDatabase("OtherDB")
        ' The store keeps its first line in the fixed order DSN, UID, PWD, DATABASE, SERVER.
        Assert.Equal("DSN=SQLCompass;UID=sa;PWD=" & RunningForm.SA_PASSWORD & ";DATABASE=OtherDB;SERVER=" & RunningForm.Server & ";", New ODBCUtil.ODBCUtil().ReadConnectionString(0))
        Assert.Equal("OtherDB", StoredRegistryValue(DSN_KEY, "Database"))
        Assert.Equal(0, RunProgram("/s", "/server=" & RunningForm.Server, "/database=CompassDB", "/userid=compassuser", "/pwd=compass123"))
        ' A non-sa login is also written to Frontshell.ini, with Trusted_Connection=no.
        Assert.Contains("Trusted_Connection=no;uid=compassuser;database=CompassDB", File.ReadAllText(IO.Path.Combine(EnvironmentFolder, "Windows", "Frontshell.ini")))
    End Sub

    <Fact>
    Public Sub DecryptThenEncryptRoundTripTheUsersPasswordsOfTheActiveDatabase()
        ChangeActiveDatabase("CompassDB")
        ' Decrypting first restores the known plain text whatever form the last run left, because
        ' decryption touches only values with the ENC: prefix.
        Assert.Equal(0, RunProgram("/Decrypt"))
        Assert.Equal(New Object() {"admin123", "operator123"}, Query("CompassDB", "SELECT password FROM Users ORDER BY user_id"))
        Assert.Equal(0, RunProgram("/Encrypt"))
        Dim encrypted = Query("CompassDB", "SELECT password FROM Users ORDER BY user_id")
        Assert.All(encrypted, Sub(p) Assert.StartsWith("ENC:", CStr(p)))
        Assert.Equal(0, RunProgram("/Decrypt"))
        Assert.Equal(New Object() {"admin123", "operator123"}, Query("CompassDB", "SELECT password FROM Users ORDER BY user_id"))
    End Sub

    <Fact>
    Public Sub DsnWritesTheDriverOfTheDsn()
        Dim driverPath As String = "", driverType As String = ""
        ' The expected driver values come from the same ClsCommon call the program uses, filled
        ' through the two ByRef strings.
        Call New ClsCommon().GetDriverDetails(True, driverPath, driverType)
        Assert.Equal(0, RunProgram("/DSN"))
        Assert.Equal(driverType, StoredRegistryValue(DSN_KEY, "Description"))
        Assert.Equal(driverPath, StoredRegistryValue(DSN_KEY, "Driver"))
    End Sub
End Class
