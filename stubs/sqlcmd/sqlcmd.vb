' Stand-in for SQL Server's sqlcmd tool: -S server -d database -i file [-U user -P password]. It
' runs the file's batches (separated by GO lines) through the SQL Server stand-in and reports each
' failing batch on the error output, going on with the next, as sqlcmd does without -b.
Imports System.IO
Imports System.Text.RegularExpressions

Module SqlCmd
    Function Main(ByVal args() As String) As Integer
        Dim options As New Dictionary(Of String, String)(StringComparer.Ordinal)
        For i = 0 To args.Length - 2 Step 2
            options(args(i)) = args(i + 1)
        Next
        ' Mono starts a process by splitting its command line as a POSIX shell does, so the
        ' backslash of an unquoted HOST\INSTANCE is lost: this machine's name run together with
        ' more is read as HOST\INSTANCE again.
        Dim host = Environment.MachineName
        If options.ContainsKey("-S") AndAlso options("-S").Length > host.Length AndAlso options("-S").StartsWith(host, StringComparison.OrdinalIgnoreCase) AndAlso options("-S")(host.Length) <> ","c Then
            options("-S") = options("-S").Insert(host.Length, "\")
        End If
        Dim value = Function(k As String) If(options.ContainsKey(k), options(k), "")
        Dim connectionString = "Server=" & value("-S") & ";Database=" & value("-d") & ";" &
            If(options.ContainsKey("-U"), "Uid=" & value("-U") & ";Pwd=" & value("-P") & ";", "Trusted_Connection=Yes;")
        Dim conn As New ADODB.Connection
        Try
            conn.Open(connectionString)
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
        Dim script = File.ReadAllText(value("-i").Replace("\"c, Path.DirectorySeparatorChar))
        For Each batch In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            If batch.Trim() = "" Then Continue For
            Try
                conn.Execute(batch)
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            End Try
        Next
        conn.Close()
        Return 0
    End Function
End Module
