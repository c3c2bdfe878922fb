' Declares an enumeration with one named member, set explicitly to 1.
Imports System.Data.SqlClient

Public Enum RDBTNENUM
    ''' <summary>
    ''' Starting at 1 means the default value 0 matches no named member.
    ''' </summary>
    RDATTACHDB_BTN = 1
End Enum
