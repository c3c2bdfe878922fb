Imports System.Reflection
Imports System.Runtime.Serialization

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers every message box and dialog that the program opens on this thread, at once, with
''' Answer, and keeps the text of each.
''' </summary>
Friend Class AnsweredMessages
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    Private WithEvents Closer As New Timer With {.Interval = 20}

    Public Sub New()
        Closer.Start()
    End Sub

    Private Sub Closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Closer.Tick
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
            Messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(box)))
            box.DialogResult = Answer
        Next
    End Sub

    Public ReadOnly Property Last As String
        Get
            Return Messages.LastOrDefault()
        End Get
    End Property

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Closer.Stop()
        Closer.Dispose()
    End Sub
End Class

''' <summary>
''' Form1 shown as the program shows it, in the installed environment of stubs/env.sh.
''' </summary>
Friend Class RunningForm
    Inherits AnsweredMessages

    Public Shared ReadOnly Server As String = UCase(Environment.MachineName) & "\COMPASS20"
    Public Const SA_PASSWORD As String = "<DEFAULT_SA_PASSWORD>"
    Public ReadOnly Form As New Form1

    Public Sub New()
        Form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A click of the user on a check box (its CheckState changes, as with the mouse).
    ''' </summary>
    Public Sub ClickCheckBox(ByVal box As CheckBox)
        GetType(CheckBox).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    Public Sub Click(ByVal control As Object)
        control.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clears "List Only Local SQL Servers" by a click, which lists the network's servers instead
    ''' (none on this machine) and lets a server be typed.
    ''' </summary>
    Public Sub ListNetworkServers()
        If Not Form.chkLocal.Checked Then ClickCheckBox(Form.chkLocal)
        ClickCheckBox(Form.chkLocal)
    End Sub

    ''' <summary>
    ''' Types the server and a SQL login and presses Fetch Databases; gives the names listed.
    ''' </summary>
    Public Function FetchDatabases(ByVal user As String, ByVal password As String, Optional ByVal serverName As String = Nothing) As List(Of String)
        If Form.chkLocal.Enabled Then ListNetworkServers()
        Form.cmbServer.Text = If(serverName, Server)
        Click(Form.rdoSqlAuth)
        Form.txtUserName.Text = user
        Form.txtPassword.Text = password
        Click(Form.cmdConnect)
        Return Form.cmbDatabase.Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToList()
    End Function

    Public Overrides Sub Dispose()
        Form.Dispose()
        MyBase.Dispose()
    End Sub
End Class

Friend Module Program
    ''' <summary>
    ''' Calls a method of Form1 by name with arguments that ByRef parameters write back into.
    ''' </summary>
    Public Function CallForm1(ByVal form As Object, ByVal name As String, ByVal args() As Object) As Object
        Dim method = GetType(Form1).GetMethods(BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).First(Function(m) m.Name = name AndAlso m.GetParameters().Length = args.Length)
        Return method.Invoke(If(form, FormatterServices.GetUninitializedObject(GetType(Form1))), args)
    End Function

    Public ReadOnly Property EnvironmentFolder As String
        Get
            Return Environment.GetEnvironmentVariable("COMPASS_ENV")
        End Get
    End Property

    ''' <summary>
    ''' The first column of a query's rows, asked of the SQL Server stand-in as sa.
    ''' </summary>
    Public Function Query(ByVal database As String, ByVal sql As String) As List(Of Object)
        Dim conn As New ADODB.Connection
        conn.Open("Server=" & RunningForm.Server & ";Database=" & database & ";Uid=sa;Pwd=" & RunningForm.SA_PASSWORD & ";")
        Dim rs = conn.Execute(sql)
        conn.Close()
        Dim values As New List(Of Object)
        Do While rs.State = ADODB.ObjectStateEnum.adStateOpen AndAlso Not rs.EOF
            values.Add(rs.Fields(0).Value)
            rs.MoveNext()
        Loop
        Return values
    End Function

    ''' <summary>
    ''' A new backup of CompassDB made by the program's own code; gives its path.
    ''' </summary>
    Public Function NewBackup() As String
        Dim path As String = ""
        Assert.True(New ClsCommon().BackUpDatabase(RunningForm.Server, "sa", RunningForm.SA_PASSWORD, "No", "CompassDB", EnvironmentFolder & "\CompassDataBase", path))
        Threading.Thread.Sleep(1100)
        Return path.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Runs the program with the arguments through the start command, and waits for it to end;
    ''' gives its exit code.
    ''' </summary>
    Public Function RunProgram(ParamArray args() As String) As Integer
        Dim root = AppContext.BaseDirectory
        While Not File.Exists(IO.Path.Combine(root, "stubs", "start.sh"))
            root = IO.Path.GetDirectoryName(root.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        Dim start As New ProcessStartInfo("bash", """" & IO.Path.Combine(root, "stubs", "start.sh") & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")))
        start.UseShellExecute = False
        start.RedirectStandardError = True
        Using p = Process.Start(start)
            Dim e = p.StandardError.ReadToEnd()
            Assert.True(p.WaitForExit(60000), "the program did not end")
            If p.ExitCode <> 0 Then Throw New Exception(e)
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' A registry value as the last process that wrote it left it on disk.
    ''' </summary>
    Public Function StoredRegistryValue(ByVal key As String, ByVal name As String) As String
        Dim file = IO.Path.Combine(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH"), "LocalMachine", key.ToLower().Replace("\"c, "/"c), "values.xml")
        Return Xml.Linq.XDocument.Load(file).Root.Elements("value").Where(Function(v) v.Attribute("name").Value = name).Select(Function(v) v.Value).FirstOrDefault()
    End Function
End Module
