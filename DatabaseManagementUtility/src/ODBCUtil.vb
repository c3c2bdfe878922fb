Imports System.IO

Namespace Global.ODBCUtil

    ''' <summary>
    ''' The store of the active connection string, one line of Connection.con in a folder; the DSN
    ''' details are rebuilt from it.
    ''' </summary>
    Public Class ODBCUtil
        Private Const FILE_NAME As String = "\Connection.con"

        Public Sub WriteConnection(ByVal strFolder As String, ByVal strConnectionString As String)
            File.WriteAllText(strFolder & FILE_NAME, strConnectionString & Environment.NewLine)
        End Sub

        ''' <summary>
        ''' Line iIndex of the folder's store; "" when there is none.
        ''' </summary>
        Public Function ReadConnection(ByVal strFolder As String, ByVal iIndex As Integer) As String
            If Not File.Exists(strFolder & FILE_NAME) Then Return ""
            Dim lines = File.ReadAllLines(strFolder & FILE_NAME)
            Return If(iIndex < lines.Length, lines(iIndex), "")
        End Function

        Public Function ReadConnectionString(ByVal iIndex As Integer) As String
            Return ReadConnection(DatabaseManagementUtility.GetCompass20InstallPath() & "\Database", iIndex)
        End Function
    End Class

End Namespace
