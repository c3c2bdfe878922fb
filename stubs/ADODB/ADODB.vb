' Stand-in for Microsoft ADO (ADODB, a COM library that can't be had here): the members the
' program calls. Every statement goes to the SQL Server stand-in (SqlServer.vb) in this process; a
' Recordset is client-side and keeps its rows after its connection is gone.
Imports System.Runtime.InteropServices

Namespace ADODB

    Public Enum CursorLocationEnum
        adUseNone = 1
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum DataTypeEnum
        adInteger = 3
        adVarWChar = 202
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    Public Class Connection
        Public Property ConnectionString As String = ""
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        ''' <summary>
        ''' CommandTimeout is stored but never read, so no statement times out in this stub, unlike
        ''' ADO, which cancels a command that runs past it.
        ''' </summary>
        Public Property CommandTimeout As Integer = 30
        Friend Session As SqlServerStandIn.Session

        Public ReadOnly Property State As Integer
            Get
                Return If(Session Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        Public Sub Open(Optional ByVal ConnectionString As String = "")
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            Session = SqlServerStandIn.Server.Connect(Me.ConnectionString)
        End Sub

        Public Function Execute(ByVal CommandText As String) As Recordset
            Return Recordset.FromResult(OpenSession().Execute(CommandText, Nothing))
        End Function

        Friend Function OpenSession() As SqlServerStandIn.Session
            If Session Is Nothing Then Throw New COMException("Operation is not allowed when the object is closed.", -2146824584)
            Return Session
        End Function

        Public Sub Close()
            OpenSession().Close()
            Session = Nothing
        End Sub
    End Class

    Public Class Recordset
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        Private Rows As DataTable
        Private Position As Integer

        Friend Shared Function FromResult(ByVal result As DataTable) As Recordset
            Dim rs As New Recordset
            rs.Rows = result
            Return rs
        End Function

        Public ReadOnly Property State As Integer
            Get
                Return If(Rows Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        ''' <summary>
        ''' Opens the rows of the statement; a statement that returns none leaves it closed.
        ''' </summary>
        Public Sub Open(ByVal Source As Object, ByVal ActiveConnection As Object)
            Dim conn As Connection = TryCast(ActiveConnection, Connection)
            If conn Is Nothing Then
                conn = New Connection
                conn.Open(CStr(ActiveConnection))
            End If
            Rows = conn.OpenSession().Execute(CStr(Source), Nothing)
            Position = 0
        End Sub

        Private ReadOnly Property OpenRows As DataTable
            Get
                If Rows Is Nothing Then Throw New COMException("Operation is not allowed when the object is closed.", -2146824584)
                Return Rows
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                ' This gives the real row count whatever the cursor, while ADO gives -1 for a
                ' forward-only cursor.
                Return OpenRows.Rows.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return Position >= OpenRows.Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Friend Function CurrentValue(ByVal Index As Object) As Object
            If EOF Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.", -2146825267)
            Return OpenRows.Rows(Position)(OpenRows.Columns(If(TypeOf Index Is String, OpenRows.Columns.IndexOf(CStr(Index)), CInt(Index))))
        End Function

        Public Sub MoveNext()
            If EOF Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.", -2146825267)
            Position += 1
        End Sub

        Public Sub MoveFirst()
            Dim unused = OpenRows
            Position = 0
        End Sub

        Public Sub Close()
            Dim unused = OpenRows
            Rows = Nothing
        End Sub
    End Class

    Public Class Fields
        Private ReadOnly Owner As Recordset

        Friend Sub New(ByVal owner As Recordset)
            Me.Owner = owner
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return New Field(Owner, Index)
            End Get
        End Property
    End Class

    Public Class Field
        Private ReadOnly Owner As Recordset
        Private ReadOnly Index As Object

        Friend Sub New(ByVal owner As Recordset, ByVal index As Object)
            Me.Owner = owner
            Me.Index = index
        End Sub

        Public ReadOnly Property Value As Object
            Get
                Return Owner.CurrentValue(Index)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A statement with ? placeholders and the values that take their places, in order.
    ''' </summary>
    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String = ""
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(Optional ByVal Name As String = "", Optional ByVal Type As DataTypeEnum = DataTypeEnum.adVarWChar, Optional ByVal Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
            ' Only Value is kept. Name, Type, Direction and Size are ignored, so values bind only
            ' by the order of Append, while ADO keeps and uses these settings.
            Return New Parameter With {.Value = Value}
        End Function

        Public Function Execute() As Recordset
            Dim values As New List(Of Object)
            For Each p As Parameter In Parameters.Items
                values.Add(p.Value)
            Next
            Return Recordset.FromResult(ActiveConnection.OpenSession().Execute(CommandText, values))
        End Function
    End Class

    Public Class Parameters
        Friend ReadOnly Items As New List(Of Parameter)

        Public Sub Append(ByVal Parameter As Parameter)
            Items.Add(Parameter)
        End Sub
    End Class

    Public Class Parameter
        Public Property Value As Object
    End Class

End Namespace
