''' <summary>
''' One test for each task the program offers its user, through Form1 as the program shows it,
''' against the SQL Server stand-in and the installed environment of stubs/env.sh.
''' </summary>
Public Class Form1Tests
    ''' <summary>
    ''' The tests set the active connection string through this store before the form starts.
    ''' </summary>
    Private ReadOnly Store As New ODBCUtil.ODBCUtil

    Private Shared Function BackupFolder() As String
        ' Backups are looked up here as files named database_*.bak.
        Return IO.Path.Combine(EnvironmentFolder, "CompassDataBase", "Backup")
    End Function

    <Fact>
    Public Sub StartShowsTheActiveDatabaseFromTheStoredConnectionStringAndTheDsnDetails()
        ' Seeds the stored connection string and the DSN values that the labels are expected to
        ' show at start.
        Store.WriteConnection(GetCompass20InstallPath() & "\Database", "DSN=SQLCompass;UID=compassuser;PWD=compass123;DATABASE=CompassDB;SERVER=" & RunningForm.Server & ";")
        SetDSNDetails("SQLCompass", "Server", RunningForm.Server)
        SetDSNDetails("SQLCompass", "Database", "CompassDB")
        Using program As New RunningForm
            ' The labels show the active connection. The login boxes for the next task start with
            ' the server and sa instead.
            Assert.Equal(RunningForm.Server, program.Form.LabelServerName.Text)
            Assert.Equal("compassuser", program.Form.LabelUserName.Text)
            Assert.Equal("CompassDB", program.Form.LabelDB.Text)
            Assert.True(program.Form.rdoRestoreDB.Enabled)
            Assert.Equal(RunningForm.Server, program.Form.cmbServer.Text)
            Assert.Equal("sa", program.Form.txtUserName.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeDatabaseRefusesAnIncompleteDatabaseAndALoginWithoutRightsThenChanges()
        ' OtherDB starts as the active database, so the final change to CompassDB shows up in the
        ' store, the DSN and Frontshell.ini.
        Store.WriteConnection(GetCompass20InstallPath() & "\Database", "DSN=SQLCompass;UID=compassuser;PWD=compass123;DATABASE=OtherDB;SERVER=" & RunningForm.Server & ";")
        Using program As New RunningForm
            Dim form = program.Form
            ' FetchDatabases logs in with the given login, fills cmbDatabase and returns the names
            ' it found.
            Assert.Contains("OtherDB", program.FetchDatabases("sa", RunningForm.SA_PASSWORD))
            form.cmbDatabase.Text = "OtherDB"
            program.Click(form.btnAction)
            ' An incomplete database is refused, and the message ends with the text of
            ' GetMissingTables.
            Assert.EndsWith("Missing tables: user_security_options, Companies, DealerFeatures", program.Last)

            program.FetchDatabases("reportuser", "report123")
            form.cmbDatabase.Text = "CompassDB"
            program.Click(form.btnAction)
            ' CompassDB is complete, but reportuser lacks the read and write rights that
            ' IsPrivilegedClient checks.
            Assert.StartsWith("Current SQL user does not have sufficient privilege", program.Last)

            program.FetchDatabases("compassuser", "compass123")
            form.cmbDatabase.Text = "CompassDB"
            program.Click(form.btnAction)
            Assert.Equal("Database changed successfully", program.Last)
            ' After the change with compassuser, Frontshell.ini carries that login.
            Assert.Contains("Trusted_Connection=no;uid=compassuser;database=CompassDB", File.ReadAllText(IO.Path.Combine(EnvironmentFolder, "Windows", "Frontshell.ini")))

            program.FetchDatabases("sa", RunningForm.SA_PASSWORD)
            form.cmbDatabase.Text = "CompassDB"
            program.Click(form.btnAction)
            ' Changing to the database that is already active is accepted again, now with sa.
            Assert.Equal("Database changed successfully", program.Last)
            Assert.Equal("CompassDB", form.LabelDB.Text)
        End Using
        ' After the form closes, the store, the DSN and Frontshell.ini all hold the last change:
        ' sa and CompassDB.
        Assert.Equal("DSN=SQLCompass;UID=sa;PWD=" & RunningForm.SA_PASSWORD & ";DATABASE=CompassDB;SERVER=" & RunningForm.Server & ";", Store.ReadConnectionString(0))
        Assert.Equal("CompassDB", GETDSNDetails("SQLCompass", "Database"))
        Dim frontshell = File.ReadAllText(IO.Path.Combine(EnvironmentFolder, "Windows", "Frontshell.ini"))
        Assert.Contains("Database Connection=Driver={ODBC Driver 13 for SQL Server};server={" & RunningForm.Server & "};Trusted_Connection=no;uid=sa;database=CompassDB", frontshell)
        ' The change also records the server's edition in the [database] section of Compass.ini.
        Assert.Contains("Express Edition", New SystemUtility.clsIniFile().ini_get("database", "SQLEdition", ""))
        ' The change leaves version 2 in SchemaVersion, returned as a Long by the query helper.
        Assert.Contains(2L, Query("CompassDB", "SELECT version FROM SchemaVersion"))
    End Sub

    <Fact>
    Public Sub BackupWritesTheDatabaseToTheBackupFolder()
        Using program As New RunningForm
            program.Form.rdoBackUpDB.Checked = True
            program.FetchDatabases("sa", RunningForm.SA_PASSWORD)
            program.Form.cmbDatabase.Text = "OtherDB"
            program.Click(program.Form.btnAction)
            Assert.StartsWith("Database Backup created Successfully", program.Last)
        End Using
        ' Single demands exactly one backup whose name starts with the database name and an
        ' underscore.
        Dim backup = Directory.GetFiles(BackupFolder(), "OtherDB_*.bak").Single()
        ' RESTORE FILELISTONLY returns one row per file in the backup; two are expected here.
        Assert.Equal(2, Query("master", "RESTORE FILELISTONLY FROM DISK = '" & backup & "'").Count)
    End Sub

    <Fact>
    Public Sub RestoreMakesANewDatabaseThatFetchDatabasesLists()
        Dim backup = NewBackup()
        ' The time-stamped name gives each run a database that doesn't exist yet.
        Dim name = "Restored" & Now.ToString("HHmmssfff")
        Using program As New RunningForm
            Dim form = program.Form
            ' compassuser may not create databases, so RestoreDatabase returns False and the last
            ' message ends with the server's error text.
            Assert.False(New ClsCommon().RestoreDatabase(RunningForm.Server, "compassuser", "compass123", "No", name, backup, EnvironmentFolder & "\CompassDataBase"))
            Assert.EndsWith("CREATE DATABASE permission denied in database 'master'.", program.Last)
            ' No is the answer to the question that the success message asks.
            program.Answer = DialogResult.No
            form.rdoRestoreDB.Checked = True
            ' Restore takes the backup by its file name in the list, the new name from
            ' RestoreDBname and the login from the text boxes.
            form.Backup_fileList.SelectedItem = IO.Path.GetFileName(backup)
            form.RestoreDBname.Text = name
            form.txtUserName.Text = "sa"
            form.txtPassword.Text = RunningForm.SA_PASSWORD
            program.Click(form.btnAction)
            Assert.StartsWith("Restored database successfully.Press Yes", program.Last)
            form.rdoChangeDB.Checked = True
            ' Back in Change Database, the restored database is among the fetched names.
            Assert.Contains(name, program.FetchDatabases("sa", RunningForm.SA_PASSWORD))
        End Using
        ' The restored copy holds all four tables the product needs.
        Assert.Equal(4, Query(name, "SELECT name FROM sysobjects WHERE name IN ('Users', 'user_security_options', 'Companies', 'DealerFeatures')").Count)
    End Sub

    <Fact>
    Public Sub PurgeDeletesTheChosenBackup()
        Dim backup = NewBackup()
        Using program As New RunningForm
            Dim form = program.Form
            form.rdoRestoreDB.Checked = True
            ' Purge is chosen inside the restore panel, so rdoRestoreDB is checked first.
            form.rdPurge.Checked = True
            form.Backup_fileList.SelectedItem = IO.Path.GetFileName(backup)
            program.Click(form.btnAction)
            Assert.StartsWith("Deleted the back up file " & IO.Path.GetFileName(backup), program.Last)
            ' The deleted file also leaves the list box.
            Assert.DoesNotContain(IO.Path.GetFileName(backup), form.Backup_fileList.Items.Cast(Of Object)().Select(Function(o) CStr(o)))
        End Using
        Assert.False(File.Exists(backup))
    End Sub

    <Fact>
    Public Sub DeleteRefusesTheActiveDatabaseAndDropsAnotherAfterItsBackup()
        Dim name = "ToDelete" & Now.ToString("HHmmssfff")
        ' A separate database is restored first so the test has something to drop.
        Assert.True(New ClsCommon().RestoreDatabase(RunningForm.Server, "sa", RunningForm.SA_PASSWORD, "No", name, NewBackup(), EnvironmentFolder & "\CompassDataBase"))
        Using program As New RunningForm
            Dim form = program.Form
            form.rdDeleteDB.Checked = True
            program.FetchDatabases("sa", RunningForm.SA_PASSWORD)
            ' LabelDB shows the active database, and choosing it is refused.
            form.cmbDatabase.Text = form.LabelDB.Text
            program.Click(form.btnAction)
            Assert.StartsWith("The selected database '" & form.LabelDB.Text & "'  is active Compass Database", program.Last)

            form.cmbDatabase.Text = name
            program.Click(form.btnAction)
            Assert.StartsWith("Deleted database " & name & " successfully.", program.Last)
        End Using
        Assert.Empty(Query("master", "SELECT name FROM sysdatabases WHERE name = '" & name & "'"))
        ' Dropping takes a backup first, named after the dropped database.
        Assert.Single(Directory.GetFiles(BackupFolder(), name & "_*.bak"))
    End Sub

    <Fact>
    Public Sub ExecuteSqlScriptsRunsThePastedScriptOnTheChosenDatabase()
        Dim table = "Pasted" & Now.ToString("HHmmssfff")
        Using program As New RunningForm
            Dim form = program.Form
            form.rdoExecuteSQL.Checked = True
            program.FetchDatabases("sa", RunningForm.SA_PASSWORD)
            form.cmbDatabase.Text = "OtherDB"
            ' The pasted text holds several statements separated by ';' and runs as one script.
            form.txtExecuteSQL.Text = "CREATE TABLE " & table & " (x INTEGER); INSERT INTO " & table & " VALUES (7);"
            program.Click(form.btnAction)
            Assert.Equal("SQL script ran successfully", program.Last)
        End Using
        Assert.Equal(New Object() {7L}, Query("OtherDB", "SELECT x FROM " & table))

        Dim folder = IO.Path.Combine(EnvironmentFolder, "Scripts" & table)
        Directory.CreateDirectory(folder)
        ' The file splits into two batches at the GO line, and each statement spans several lines.
        File.WriteAllText(IO.Path.Combine(folder, "a.sql"), "UPDATE " & table & vbCrLf & "SET x = 8" & vbCrLf & vbCrLf & "GO" & vbCrLf & "INSERT INTO " & table & vbCrLf & "VALUES (9)" & vbCrLf)
        Using program As New RunningForm
            ' Form1's RunBrowsedSQLScripts is called by name with the server, the login, "No" for
            ' Windows authentication, the database, False and the folder.
            CallForm1(program.Form, "RunBrowsedSQLScripts", {RunningForm.Server, "sa", RunningForm.SA_PASSWORD, "No", "OtherDB", False, folder})
            Assert.Equal("Done !", program.Last)
        End Using
        ' 8 comes from the first batch updating 7, and 9 comes from the second batch, so both
        ' batches ran.
        Assert.Equal(New Object() {8L, 9L}, Query("OtherDB", "SELECT x FROM " & table & " ORDER BY x"))
    End Sub

    <Fact>
    Public Sub MigrateAccessDbNamesTheAccessFilesMissingFromTheFolder()
        Dim folder = IO.Path.Combine(EnvironmentFolder, "Access" & Now.ToString("HHmmssfff"))
        Directory.CreateDirectory(folder)
        ' The files are empty, so the check can depend only on their names.
        File.WriteAllText(IO.Path.Combine(folder, "Download.mdb"), "")
        File.WriteAllText(IO.Path.Combine(folder, "History.mdb"), "")
        Using program As New RunningForm
            Dim form = program.Form
            program.Answer = DialogResult.Yes
            form.rdMigrateAccess.Checked = True
            form.lblAccessDBPath.Text = folder
            form.txtUserName.Text = "sa"
            form.txtPassword.Text = RunningForm.SA_PASSWORD
            program.Click(form.btnAction)
            ' The message lists E20001.mdb and System.mda as missing and ends with a trailing
            ' space.
            Assert.Equal("The following files are missing in the folder " & folder & "." & vbCrLf & vbCrLf & "E20001.mdb" & vbCrLf & "System.mda ", program.Last)
        End Using
    End Sub

    <Fact>
    Public Sub AttachPanelShowsTheDataFolderOfTheChosenInstance()
        Using program As New RunningForm
            program.Form.rdAttachDB.Checked = True
            ' Opening the Attach panel fills lbDbPath with the data folder under the environment
            ' folder.
            Assert.Equal(IO.Path.Combine(EnvironmentFolder, "MSSQL", "Data"), program.Form.lbDbPath.Text)
        End Using
        Using program As New RunningForm
            ' After ListNetworkServers, opening the panel reports that the server and instance
            ' can't be fetched.
            program.ListNetworkServers()
            program.Form.rdAttachDB.Checked = True
            Assert.Equal("Unable to fetch SQL Server and instance", program.Last)
        End Using
    End Sub
End Class
