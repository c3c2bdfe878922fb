' Handles the server-choice part of the form. Toggling the local checkbox reloads the server list
' and sets whether a server name can be typed. Both close buttons end the application. The
' connection target comes from strServerPort when it is non-empty, otherwise from the server box
' text. Most steps write entry, exit or error lines to the application log.
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.ComponentModel

Partial Friend Class Form1
	Inherits System.Windows.Forms.Form
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents cmdConnect As System.Windows.Forms.Button
	Public WithEvents cmbDatabase As System.Windows.Forms.ComboBox
	Public WithEvents rdoSecure As System.Windows.Forms.RadioButton

#Region "Local System Vars"

	Private Sub chkLocal_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkLocal.CheckStateChanged
		Try
			My.Application.Log.WriteEntry(Now.ToString + "  ::  " + "chkLocal_CheckStateChanged In ")
			LoadSQLServerList()
			' When checked, the box only allows picking a listed server; when unchecked, any name
			' can be typed.
			If chkLocal.Checked Then
				Me.cmbServer.DropDownStyle = ComboBoxStyle.DropDownList
			Else
                Me.cmbServer.DropDownStyle = ComboBoxStyle.DropDown
            End If
			Me.cmbServer.Focus()
			My.Application.Log.WriteEntry(Now.ToString + "  ::  " + "chkLocal_CheckStateChanged OUT ")
		Catch ex As Exception
			My.Application.Log.WriteEntry(Err.Number.ToString + " " + Err.Description + " " + ex.Message, TraceEventType.Error)
		End Try

	End Sub

    ''' <summary>
    ''' Both close buttons share this handler, and End stops the whole application at once.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click, btnAttachClose.Click
        Try
            End

        Catch ex As Exception
            My.Application.Log.WriteEntry(Now.ToString + "  ::  " + Err.Number.ToString + " " + Err.Description + " " + ex.Message, TraceEventType.Error)

        End Try
    End Sub

	Private Function GetServerWithPort() As String
		My.Application.Log.WriteEntry(Now.ToString + "  ::  " + "GetServerWithPort In ")
		' An empty strServerPort falls back to the server box text.
		If strServerPort <> "" Then
			GetServerWithPort = strServerPort
		Else
			GetServerWithPort = Me.cmbServer.Text
		End If
		My.Application.Log.WriteEntry(Now.ToString + "  ::  " + "GetServerWithPort Out ")
	End Function

#End Region


End Class
