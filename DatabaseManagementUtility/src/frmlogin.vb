Imports System
Imports System.Data
Imports System.Data.OleDb


Partial Public Class frmlogin
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Shared folder that must hold download.mdb and System.mda before OK is clicked, because both
    ''' file paths are built by appending those names to it.
    ''' </summary>
    Public Shared accessPath As String = String.Empty
    Const UTILITY_NAME = "Database Management Utility"

    Public strAccessDBFilePathTrg As String
    Public strSystemDBFilePath As String

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Dim con As OleDbConnection = Nothing
        Isadmin = False
        strAccessDBFilePathTrg = accessPath + "\download.mdb"
        strSystemDBFilePath = accessPath + "\System.mda"
        ' Opens download.mdb through the Jet 4.0 provider, with System.mda in the same folder
        ' named as the workgroup system database.
        Dim strcon1 As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source='" + strAccessDBFilePathTrg + "';Persist Security Info=True;User ID=migrationuser;Password=PASSWORD_PLACEHOLDER;Jet OLEDB:System database='" + strSystemDBFilePath + "'"

        Try

            ' Jet binds the ? placeholders by position and ignores the parameter names, so the
            ' name must be added before the password.
            Dim sqlstring As String = "select Global_Option_id, value from user_security_options where user_id= ( select user_id from Users where name=? and password=?) order by Global_Option_id"
            con = New OleDbConnection(strcon1)
            If con.State = ConnectionState.Closed Then
                con.Open()
            End If
            Dim cmd As OleDbCommand = New OleDbCommand(sqlstring, con)
            cmd.Parameters.AddWithValue("@name", txtusername.Text)
            cmd.Parameters.AddWithValue("@password", txtpassword.Text)
            Dim dr As OleDbDataReader = cmd.ExecuteReader

            ' Rows arrive ordered by option id, and only option 1 with value -1 grants admin,
            ' jumping straight to the label. Any other option id resets the flag to False. For
            ' example, rows (1,-1) give True, while rows (1,0),(2,5) leave it False.
            While dr.Read()
                If dr("Global_Option_id").ToString() = "1" Then
                    If dr("value").ToString() = "-1" Then
                        Isadmin = True
                        GoTo LINE
                    End If
                Else
                    Isadmin = False
                End If
            End While
        Catch oldbex As OleDbException
            MsgBox(oldbex.Message, MsgBoxStyle.Critical, "oledb Error")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "General Error")
        End Try
' Both branches close the connection and the form, so the only result left behind is the value of
' Isadmin.
LINE:   If Isadmin = True Then
            If con.State = ConnectionState.Open Then
                con.Close()
            End If
            Me.Close()
        Else
            MessageBox.Show("You dont have admin access to do migration from Access to SQL", UTILITY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            If con IsNot Nothing AndAlso con.State = ConnectionState.Open Then
                con.Close()
            End If
            Me.Close()
        End If

    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub frmlogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private blnIsadmin As Boolean
    ''' <summary>
    ''' Reset to False at the start of each OK click and set True only by the option 1 check.
    ''' </summary>
    Public Property Isadmin() As Boolean
        Get
            Return blnIsadmin
        End Get
        Set(ByVal value As Boolean)
            blnIsadmin = value
        End Set
    End Property
End Class
