''' <summary>
''' The rules of the installation's own components (InstallationUtil), through the SQL Server
''' stand-in.
''' </summary>
Public Class ComponentTests
    ''' <summary>
    ''' The Database part is added only when one is given, so the server-level checks run in the
    ''' login's default database.
    ''' </summary>
    Private Shared Function Login(ByVal user As String, ByVal password As String, Optional ByVal database As String = Nothing) As String
        Return "Driver={SQL Server};Server=" & RunningForm.Server & ";" & If(database Is Nothing, "", "Database=" & database & ";") & "Uid=" & user & ";Pwd=" & password & ";"
    End Function

    <Fact>
    Public Sub TheCompatibilityCheckNamesTheTablesADatabaseLacks()
        ' OtherDB has Users and none of the other three tables, so the message lists those three
        ' in the order of REQUIRED_TABLES.
        Assert.Equal(0, IsCompatibleDatabase(RunningForm.Server, "OtherDB", "sa", RunningForm.SA_PASSWORD, False))
        Assert.Equal("Missing tables: user_security_options, Companies, DealerFeatures", GetMissingTables())
        Assert.Equal(1, IsCompatibleDatabase(RunningForm.Server, "CompassDB", "sa", RunningForm.SA_PASSWORD, False))
        ' IsCompatibleDatabase clears the message before querying, so a passing check leaves it
        ' empty.
        Assert.Equal("", GetMissingTables())
        ' A failed login also gives 0, because the query helper then returns Nothing.
        Assert.Equal(0, IsCompatibleDatabase(RunningForm.Server, "CompassDB", "sa", "wrong", False))
    End Sub

    <Fact>
    Public Sub ServerRightsAreTheSysadminsAndDatabaseRightsNeedReadAndWrite()
        Assert.Equal(1, IsPrivilegedServer(Login("sa", RunningForm.SA_PASSWORD)))
        Assert.Equal(0, IsPrivilegedServer(Login("compassuser", "compass123")))
        Assert.Equal(0, IsPrivilegedServer(Login("sa", "wrong")))
        Assert.Equal(1, IsPrivilegedClient(Login("compassuser", "compass123", "CompassDB"), "CompassDB"))
        ' reportuser lacks at least one of db_datareader and db_datawriter in CompassDB.
        ' compassuser has both there but not in OtherDB.
        Assert.Equal(0, IsPrivilegedClient(Login("reportuser", "report123", "CompassDB"), "CompassDB"))
        Assert.Equal(0, IsPrivilegedClient(Login("compassuser", "compass123", "OtherDB"), "OtherDB"))
    End Sub

    <Fact>
    Public Sub PasswordsEncryptOnceAndDecryptBackToTheirText()
        ' Removing rows 10 and 11 first lets the test run again on the same database.
        Query("OtherDB", "DELETE FROM Users WHERE user_id IN (10, 11)")
        ' The NULL password of user 11 must be skipped without ending the loop.
        Query("OtherDB", "INSERT INTO Users VALUES (10, 'a', 'secret'), (11, 'b', NULL)")
        Dim passwords = Function() Query("OtherDB", "SELECT password FROM Users WHERE user_id = 10").Single()
        Assert.Equal(1, EncryptDecryptUserPasswords(Login("sa", RunningForm.SA_PASSWORD, "OtherDB"), True))
        Dim encrypted = passwords()
        Assert.StartsWith("ENC:", encrypted)
        ' The second pass finds the prefix and leaves the value as it is. The second decrypt below
        ' does the same for plain text.
        EncryptDecryptUserPasswords(Login("sa", RunningForm.SA_PASSWORD, "OtherDB"), True)
        Assert.Equal(encrypted, passwords())
        Assert.Equal(1, EncryptDecryptUserPasswords(Login("sa", RunningForm.SA_PASSWORD, "OtherDB"), False))
        Assert.Equal("secret", passwords())
        EncryptDecryptUserPasswords(Login("sa", RunningForm.SA_PASSWORD, "OtherDB"), False)
        Assert.Equal("secret", passwords())
        ' The failed login is caught inside, logged, and returned as 0.
        Assert.Equal(0, EncryptDecryptUserPasswords(Login("sa", "wrong", "OtherDB"), True))
    End Sub

    <Fact>
    Public Sub ThePasswordOfAConnectionStringIsMaskedWhateverTheCaseOfItsKey()
        ' The key keeps its own case, and everything up to the next ';' or the end becomes nine
        ' stars.
        Assert.Equal("Server=a;Uid=u;PWD=*********;", ReplacePasswordWithStarInConnString("Server=a;Uid=u;PWD=secret;"))
        Assert.Equal("Data Source=a;password=*********;Database=d", ReplacePasswordWithStarInConnString("Data Source=a;password=x;Database=d"))
    End Sub
End Class
