''' <summary>
''' The rules and error paths that the program's tasks rest on.
''' </summary>
Public Class RuleTests
    Private ReadOnly Common As New ClsCommon

    ''' <summary>
    ''' Form1's ParseArgument gets the args, index 1 and "unchanged" in an array. The ByRef results
    ''' come back through that array, so the result is the return value, the index reached and the
    ''' value read.
    ''' </summary>
    Private Shared Function Parse(ByVal args() As String) As Object()
        Dim call_() As Object = {args, 1, "unchanged"}
        Dim result = CallForm1(Nothing, "ParseArgument", call_)
        Return {result, call_(1), call_(2)}
    End Function

    <Fact>
    Public Sub ParseArgumentTakesItsThreeFormsAndRejectsAnotherSwitchAsValue()
        ' The index ends on the last element read: 1 for "/server=SQL01", 2 for "/server="
        ' "SQL01", 3 for "/server" "=" "SQL01".
        Assert.Equal(New Object() {True, 1, "SQL01"}, Parse({"exe", "/server=SQL01"}))
        Assert.Equal(New Object() {True, 2, "SQL01"}, Parse({"exe", "/server=", "SQL01"}))
        Assert.Equal(New Object() {True, 3, "SQL01"}, Parse({"exe", "/server", "=", "SQL01"}))
        Assert.Equal(New Object() {True, 2, "SQL01"}, Parse({"exe", "/server", "=SQL01"}))
        ' A switch where the value should be returns False and leaves the value alone, but the
        ' index still moves to 2.
        Assert.Equal(New Object() {False, 2, "unchanged"}, Parse({"exe", "/server=", "/database=x"}))
    End Sub

    <Fact>
    Public Sub SetServerWithPortTakesOnlyFourOrFiveDigitsAndOnlyInChangeDatabase()
        Using program As New RunningForm
            Dim form = program.Form
            program.FetchDatabases("sa", RunningForm.SA_PASSWORD, "SQL01")
            ' Sets the port box and returns Nothing when SetServerWithPort refuses it, else the
            ' server that GetServerWithPort builds.
            Dim serverFor = Function(port As String) As String
                                form.txtPortNo.Text = port
                                If Not CallForm1(form, "SetServerWithPort", {}) Then Return Nothing
                                Return CallForm1(form, "GetServerWithPort", {})
                            End Function
            ' A port is added after a comma, and an empty port leaves the server as it is.
            Assert.Equal("SQL01,1433", serverFor("1433"))
            Assert.Equal("SQL01,14330", serverFor("14330"))
            Assert.Equal("SQL01", serverFor(""))
            ' Three digits are refused with the message and the box is cleared; "14a3" is refused
            ' as well.
            Assert.Null(serverFor("143"))
            Assert.Equal("Only 4 or 5 digit number is allowed for Port Number...", program.Last)
            Assert.Equal("", form.txtPortNo.Text)
            Assert.Null(serverFor("14a3"))
            ' Outside Change Database the port is ignored, and the server is cmbServer's text.
            form.rdoBackUpDB.Checked = True
            form.cmbServer.Text = RunningForm.Server
            Assert.Equal(RunningForm.Server, serverFor("1433"))
        End Using
    End Sub

    <Fact>
    Public Sub DatabaseNamesRefuseBlanksSpecialCharactersAndTheSystemNamesOfTheInstance()
        Using messages As New AnsweredMessages
            ' AnsweredMessages answers message boxes, and Last holds the latest text.
            Assert.False(Common.IsValidDBName("  ", "HOST"))
            Assert.Equal("A database name cannot consist of all whitespace characters", messages.Last)
            ' Parentheses are refused as special characters, while the underscore in "Sales_2" is
            ' allowed.
            Assert.False(Common.IsValidDBName("Sales(2)", "HOST"))
            Assert.False(Common.IsValidDBName("TempDB", "HOST"))
            Assert.False(Common.IsValidDBName("ReportServer", "HOST"))
            ' On a named instance the report databases carry "$" and the instance name, so plain
            ' ReportServer is allowed there. The names are matched in any case.
            Assert.True(Common.IsValidDBName("ReportServer", "HOST\COMPASS20"))
            Assert.False(Common.IsValidDBName("reportserver$compass20tempdb", "HOST\COMPASS20"))
            Assert.True(Common.IsValidDBName("Sales_2", "HOST\COMPASS20"))
        End Using
        Assert.True(Common.IsSystemDatabaseName("MASTER", "HOST"))
        ' Only the whole name matches, so "masters" is not a system name.
        Assert.False(Common.IsSystemDatabaseName("masters", "HOST"))
        Assert.True(Common.IsSystemDatabaseName("ReportServerTempDB", "HOST"))
        Assert.False(Common.IsSystemDatabaseName("ReportServer", "HOST\COMPASS20"))
        Assert.True(Common.IsSystemDatabaseName("ReportServer$COMPASS20", "HOST\COMPASS20"))
    End Sub

    <Fact>
    Public Sub ConnectionStringTokensTakeTheLoginFromTheStringAndServerAndDatabaseFromTheDsn()
        SetDSNDetails("TokensDSN", "Server", "HOST\INST")
        SetDSNDetails("TokensDSN", "Database", "Sales")
        Dim dsn As String = "", server As String = "", database As String = "", user As String = "", password As String = "", trusted As String = ""
        Common.GetTokensfromConnString("DSN=TokensDSN;UID=u1;PWD=p1;DATABASE=x;SERVER=y;", dsn, server, database, user, password, trusted)
        ' Server and Database come from the DSN's registry values, not from DATABASE=x and
        ' SERVER=y. UID and PWD come from the string, and trusted is "No" when a login is given.
        Assert.Equal({"TokensDSN", "HOST\INST", "Sales", "u1", "p1", "No"}, {dsn, server, database, user, password, trusted})
        ' Clearing the outputs makes sure the next values come from the call itself.
        user = "" : password = "" : trusted = ""
        Common.GetTokensfromConnString("DSN=TokensDSN;Trusted_Connection=yes;", dsn, server, database, user, password, trusted)
        Assert.Equal("Yes", trusted)
        trusted = ""
        Common.GetTokensfromConnString("DSN=TokensDSN;", dsn, server, database, user, password, trusted)
        ' With neither a UID nor Trusted_Connection, trusted is "Yes".
        Assert.Equal("Yes", trusted)
    End Sub

    <Fact>
    Public Sub ErrorMessagesLoseTheirBracketedSourcesButNotTheirText()
        ' The leading bracketed sources are removed. "[A]" with nothing after it stays whole, and
        ' Nothing becomes "".
        Assert.Equal("Login failed for user 'x'.", Common.FormatErrorMessage("[Microsoft][ODBC SQL Server Driver][SQL Server]Login failed for user 'x'."))
        Assert.Equal(" text", Common.FormatErrorMessage("[A] text"))
        Assert.Equal("[A]", Common.FormatErrorMessage("[A]"))
        Assert.Equal("", Common.FormatErrorMessage(Nothing))
    End Sub

    <Fact>
    Public Sub TheInstanceIsWhatFollowsTheBackslashElseTheDefaultInstance()
        Assert.Equal("COMPASS20", Common.GetInstanceName("HOST\COMPASS20"))
        Assert.Equal("MSSQLSERVER", Common.GetInstanceName("HOST"))
        ' Without a backslash the default instance is returned, even when a ",port" follows.
        Assert.Equal("MSSQLSERVER", Common.GetInstanceName("HOST,1433"))
    End Sub

    <Fact>
    Public Sub AClientInstallationLeavesOnlyChangeDatabase()
        ' The key is opened writable, and Finally sets it back to Server so later tests see a
        ' server install even if an assertion fails.
        Dim key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Honeywell\Installation_Compass", True)
        key.SetValue("InstallationType", "Client")
        Try
            Using program As New RunningForm
                Assert.True(program.Form.rdoChangeDB.Enabled)
                ' Or evaluates every option, so any enabled one fails the test.
                Assert.False(program.Form.rdoRestoreDB.Enabled Or program.Form.rdoBackUpDB.Enabled Or program.Form.rdDeleteDB.Enabled Or program.Form.rdoExecuteSQL.Enabled Or program.Form.rdAttachDB.Enabled Or program.Form.rdMigrateAccess.Enabled)
            End Using
        Finally
            key.SetValue("InstallationType", "Server")
        End Try
    End Sub

    <Fact>
    Public Sub AccessLoginThatCannotBeCheckedIsRefusedAndClosesTheDialog()
        ' accessPath is shared, so it is set before the form exists.
        frmlogin.accessPath = EnvironmentFolder
        Using messages As New AnsweredMessages, login As New frmlogin
            login.Show()
            ' Clicking OK is refused, Isadmin stays False and the form hides.
            login.OK.PerformClick()
            Assert.Equal("You dont have admin access to do migration from Access to SQL", messages.Last)
            Assert.False(login.Isadmin)
            Assert.False(login.Visible)
        End Using
    End Sub
End Class
