Imports System.Text

Module EncodeUtil
    ''' <summary>
    ''' The SQL password in the encoded form that ChangeDatabase stores in the registry.
    ''' </summary>
    Public Function EncodeSQLPwd(ByVal text As String) As String
        Return Convert.ToBase64String(Encoding.Unicode.GetBytes(text))
    End Function
End Module
