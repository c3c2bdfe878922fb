Imports System.IO
Imports System.Runtime.InteropServices

Namespace Global.SystemUtility

    ''' <summary>
    ''' The program's ini file, Compass.ini under the install path.
    ''' </summary>
    <ComImport(), Guid("6B0D5D1E-2C4B-4E0B-9A51-3F1C2D7E8A01"), CoClass(GetType(clsIniFileClass))>
    Public Interface clsIniFile
        ''' <summary>
        ''' Returns strDefault when the section or the key is absent; otherwise the text after the
        ''' first '=' of the key's line, trimmed, so "Path = a=b" gives "a=b".
        ''' </summary>
        Function ini_get(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As String
        ''' <summary>
        ''' Replaces the key's line, or inserts it at the end of its section, or appends a new
        ''' section with the key at the end of the file.
        ''' </summary>
        Sub ini_write(ByVal strSection As String, ByVal strKey As String, ByVal strValue As String)
    End Interface

    ''' <summary>
    ''' Each call reads the whole file again and keeps nothing between calls.
    ''' </summary>
    Public Class clsIniFileClass
        Implements clsIniFile

        Private Function IniPath() As String
            Return DatabaseManagementUtility.GetCompass20InstallPath() & "\Compass.ini"
        End Function

        Private Function ReadLines() As List(Of String)
            ' A missing file reads as no lines, so ini_get returns the default and ini_write
            ' creates the file.
            Return If(File.Exists(IniPath()), File.ReadAllLines(IniPath()).ToList(), New List(Of String))
        End Function

        ''' <summary>
        ''' The index of the key's line in the section, or of the line after the section's last
        ''' line (-1 when there is no such section) in sectionEnd.
        ''' </summary>
        Private Function FindKey(ByVal lines As List(Of String), ByVal strSection As String, ByVal strKey As String, ByRef sectionEnd As Integer) As Integer
            Dim inSection As Boolean = False
            sectionEnd = -1
            For i = 0 To lines.Count - 1
                Dim line = lines(i).Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    ' Section names compare without regard to case or surrounding spaces; a later
                    ' header with the same name turns the section on again.
                    inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), strSection, StringComparison.OrdinalIgnoreCase)
                    If inSection Then sectionEnd = i + 1
                ElseIf inSection Then
                    ' Blank lines don't move sectionEnd. For "[a]", "x=1", "", "[b]", sectionEnd
                    ' is 2, so a new key lands after "x=1" and before the blank line.
                    If line <> "" Then sectionEnd = i + 1
                    Dim eq = line.IndexOf("="c)
                    ' A line needs a non-empty name before its first '=' to count as a key.
                    If eq > 0 AndAlso String.Equals(line.Substring(0, eq).Trim(), strKey, StringComparison.OrdinalIgnoreCase) Then Return i
                End If
            Next
            Return -1
        End Function

        Public Function ini_get(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As String Implements clsIniFile.ini_get
            Dim lines = ReadLines()
            ' The literal 0 only fills the ByRef argument; ini_get has no use for the section end.
            Dim index = FindKey(lines, strSection, strKey, 0)
            If index < 0 Then Return strDefault
            Return lines(index).Substring(lines(index).IndexOf("="c) + 1).Trim()
        End Function

        Public Sub ini_write(ByVal strSection As String, ByVal strKey As String, ByVal strValue As String) Implements clsIniFile.ini_write
            Dim lines = ReadLines()
            Dim sectionEnd As Integer
            Dim index = FindKey(lines, strSection, strKey, sectionEnd)
            If index >= 0 Then
                ' The line is rewritten as key=value, so any spacing it had around '=' is lost.
                lines(index) = strKey & "=" & strValue
            ElseIf sectionEnd >= 0 Then
                lines.Insert(sectionEnd, strKey & "=" & strValue)
            Else
                lines.Add("[" & strSection & "]")
                lines.Add(strKey & "=" & strValue)
            End If
            File.WriteAllLines(IniPath(), lines)
        End Sub
    End Class

    Public Class CRegistry
    End Class

End Namespace
