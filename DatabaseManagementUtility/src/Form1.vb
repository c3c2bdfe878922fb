' Declares the designer half of the main form. It holds Win32 entry points for paths, process
' checks and profile files, registry subkey paths and default values, and the string fields that
' carry server, database, credential and path state. It also declares the controls the form shows.
' The constructor calls InitializeComponent before anything else, and each WithEvents control
' field stays Nothing until that call. Dispose releases the component container only on explicit
' disposal, then always passes control to the base form. Every field and constant here is visible
' to every other partial part of this class.
Imports ADODB.Connection
Imports System.Data.SqlClient
Imports Microsoft.Win32


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class Form1
    Inherits System.Windows.Forms.Form

#Region "APIS"

#Region "Methods used for OS version and Bittyness check"
    ''' <summary>
    ''' Declare without a charset marshals strings as ANSI. Each DLL is loaded on its first call, so
    ''' a missing file surfaces there as DllNotFoundException, not when the form is built.
    ''' </summary>
    ''' <summary>
    ''' The A alias takes ANSI strings. shortPath must be a preallocated String such as Space(260),
    ''' and shortBufferSize must not exceed its length. A result of zero means failure. A result
    ''' above the buffer size is the length needed, and the buffer is then left unfilled.
    ''' </summary>
    Private Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" (ByVal longPath As String, ByVal shortPath As String, ByVal shortBufferSize As Integer) As Integer
    ''' <summary>
    ''' A False return means the query itself failed, so the ByRef flag is meaningful only when the
    ''' function returns True. A Declare statement marshals the Boolean as a four-byte Win32 BOOL.
    ''' </summary>
    Private Declare Function IsWow64Process Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByRef lpSystemInfo As Boolean) As Boolean
    ''' <summary>
    ''' Without a charset the name is passed as ANSI. A zero handle means the named module is not
    ''' loaded in the current process.
    ''' </summary>
    Private Declare Function GetModuleHandle Lib "kernel32.dll" (ByVal moduleName As String) As IntPtr
    ''' <summary>
    ''' Returns a pseudo-handle for the calling process. It needs no CloseHandle and has meaning
    ''' only inside this process.
    ''' </summary>
    Private Declare Function GetCurrentProcess Lib "kernel32.dll" () As IntPtr
    'Cyber Security: 99080
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpName As String) As Integer

#End Region
    'Constants
    Private Const REGPATH_FLEX_PASSWORD As String = "Software\Honeywell\GalaxyRS"
    ''' <summary>
    ''' This subkey and the next have the same last segment, ConnectionString, under two different
    ''' parent keys.
    ''' </summary>
    Private Const REGPATH_CONN_STRING As String = "Software\Honeywell\COMPASS\ConnectionString"
    Private Const REGPATH_CONN_STRING_BACKUP_COMPASS As String = "Software\Honeywell\COMPASSBackup\ConnectionString"
    ''' <summary>
    ''' Holds the settings of the ODBC data source whose name is the final segment, SQLCompass.
    ''' </summary>
    Private Const REGPATH_SQLCompassDSNDetails As String = "Software\ODBC\ODBC.INI\SQLCompass"
    ''' <summary>
    ''' This key lists each data source name as a value, with the driver name as its data.
    ''' </summary>
    Private Const REGPATH_SQLCompassDSN As String = "Software\ODBC\ODBC.INI\ODBC Data Sources"
    Private Const REGPATH_Shell As String = "Software\Honeywell\COMPASS\Shell" 'To populate the the Installation DLL path so as to update (COMPASShell)CONNECT_ANSI
    Private Const REGPATH_LOG As String = "SOFTWARE\Honeywell\COMPASS\Log" 'Reg key contains the path of the error log file
    ''' <summary>
    ''' The parent key under which SQL Server registers its installed instances.
    ''' </summary>
    Private Const REGPATH_LOCALSQLINSTANCE As String = "SOFTWARE\Microsoft\Microsoft SQL Server"
    Private Const UTILITY_NAME As String = "Database Management Utility"
    Private Const REGPATH_INSTALLEDPATH As String = "SOFTWARE\NORVIBEX\Compass"
    Private Const REGPATH_COMPASSINSTALLATION As String = "SOFTWARE\Honeywell\Installation_Compass"
    ''' <summary>
    ''' Default SQL instance name, used when no other instance name is available.
    ''' </summary>
    Private Const DEF_INSTANCE As String = "compass20"
    ''' <summary>
    ''' sa is SQL Server's built-in system administrator login.
    ''' </summary>
    Private Const DEF_USER_NAME As String = "sa"
    Private Const DEF_PASSWORD As String = "<DEFAULT_SA_PASSWORD>"
    ''' <summary>
    ''' These four literals are stored as plain text values, so comparisons against them must match
    ''' their exact case.
    ''' </summary>
    Private Const DEF_YES As String = "Yes"
    Private Const DEF_NO As String = "No"
    Private Const DEF_CLIENT As String = "Client"
    Private Const DEF_SERVER As String = "Server"
    ''' <summary>
    ''' The two literals are joined with &amp; when the constant is compiled, giving one message
    ''' with no break between its sentences.
    ''' </summary>
    Private Const MSG_INSUFFICIENT_USER_PRIVILEGE As String = "Current SQL user does not have sufficient privilege to complete this operation. " & _
                                                              "Tools like SQL server Management studio can be used to change the privilege level of SQL users"
    Private strServName As String
    Private regKey As Microsoft.Win32.RegistryKey
    ''' <summary>
    ''' VB array bounds are upper bounds, so (4) gives five slots, indexed 0 to 4.
    ''' </summary>
    Private strServNam(4) As String
    ''' <summary>
    ''' These strings start as "", so length checks and concatenation on them work before any
    ''' assignment. strServName and strCompassPath have no initialiser, so they are Nothing until
    ''' set.
    ''' </summary>
    Private strSQLInstanceName As String = ""
    Private strSQLInstancePath As String = ""
    Private strDSN As String = ""
    Private strServerPort As String = ""
    Private strServer As String = ""
    Private strDatabase As String = ""
    Private strUser As String = ""
    Private strPass As String = ""
    Private strInstallPath As String = ""
    ''' <summary>
    ''' Held as a String rather than a Boolean, so checks on it compare text.
    ''' </summary>
    Private TrustConnect As String = ""
    Private strRestorePath As String = ""
    ''' <summary>
    ''' Nothing until some code assigns an instance, so any member call on it before then throws
    ''' NullReferenceException.
    ''' </summary>
    Private objClsCommon As ClsCommon
    Private strAccessDBPath As String = ""
    ''' <summary>
    ''' Starts False, as Boolean fields do by default.
    ''' </summary>
    Private blnCalledFromMigration As Boolean
    Private strCompassPath As String

    ''' <summary>
    ''' Dim at class level declares Private fields, the same access as the Private lines above. The
    ''' Booleans start False and the Strings start as Nothing, because these fields have no
    ''' initialisers.
    ''' </summary>
    Dim bSilent As Boolean
    Dim bSilentInstall As Boolean
    Dim bInit As Boolean
    Dim strProvider As String
    Dim strDriverPath As String
    Dim strDriverType As String

#End Region

    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger step over this constructor.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only on an explicit Dispose call. When the finalizer runs, managed
        ' objects may already be gone, so the container is skipped.
        If Disposing Then
            ' The container is Nothing when the form holds no components that need it.
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' Runs in both cases, so the base form always frees its window handle.
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' For a WithEvents field, assigning a different control detaches the Handles-clause handlers
    ''' from the old control and attaches them to the new one. Reassigning a field at run time
    ''' therefore moves event wiring.
    ''' </summary>
    Public WithEvents rdoRestoreDB As System.Windows.Forms.RadioButton
    Public WithEvents rdoChangeDB As System.Windows.Forms.RadioButton
    Public WithEvents rdoBackUpDB As System.Windows.Forms.RadioButton
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents lbl_Existing_server As System.Windows.Forms.Label
    Public WithEvents frmDBSelection As System.Windows.Forms.GroupBox
    Public WithEvents rdoSqlAuth As System.Windows.Forms.RadioButton
    Public WithEvents rdoWinAuth As System.Windows.Forms.RadioButton
    Public WithEvents chkLocal As System.Windows.Forms.CheckBox
    Public WithEvents cmbServer As System.Windows.Forms.ComboBox
    Public WithEvents txtUserName As System.Windows.Forms.TextBox
    Public WithEvents txtPassword As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Names that begin with an underscore and end in _0 are used exactly as they stand.
    ''' </summary>
    Public WithEvents _lblDatabase_0 As System.Windows.Forms.Label
    Public WithEvents _lblServer_0 As System.Windows.Forms.Label
    Public WithEvents _lblUserName_0 As System.Windows.Forms.Label
    Public WithEvents lblPassword As System.Windows.Forms.Label
    Public WithEvents frmDBDetails As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' From here on the fields are Friend, so code outside the assembly cannot reach them, unlike
    ''' the Public fields above.
    ''' </summary>
    Friend WithEvents LabelDB As System.Windows.Forms.Label
    Friend WithEvents LabelUserName As System.Windows.Forms.Label
    Friend WithEvents LabelServerName As System.Windows.Forms.Label
    Friend WithEvents Backup_fileList As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_Bak_File As System.Windows.Forms.Label
    ''' <summary>
    ''' A RichTextBox declared under a lbl prefix. Treat it as a RichTextBox, not a Label, when
    ''' setting its text or properties.
    ''' </summary>
    Friend WithEvents lblBackPath As System.Windows.Forms.RichTextBox
    Friend WithEvents rdMigrateAccess As System.Windows.Forms.RadioButton
    Friend WithEvents grpInputAccess As System.Windows.Forms.GroupBox
    Friend WithEvents btnBrowseAccessDB As System.Windows.Forms.Button
    Friend WithEvents lblAccessDBPath As System.Windows.Forms.Label
    Friend WithEvents lblmigrationProgress As System.Windows.Forms.Label
    Friend WithEvents lblClientInstalln As System.Windows.Forms.Label
    Friend WithEvents grpBakFiles As System.Windows.Forms.GroupBox
    Friend WithEvents grpRestorePurge As System.Windows.Forms.GroupBox
    Friend WithEvents rdPurge As System.Windows.Forms.RadioButton
    Friend WithEvents rdRestore As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' A ProgressBar's Value must stay between Minimum and Maximum, or assigning it throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents grpBrowseSQL As System.Windows.Forms.GroupBox
    Friend WithEvents txtSQLscript As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rdoPasteSQL As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBrowseSQL As System.Windows.Forms.RadioButton
    Friend WithEvents chkRunSQLscript As System.Windows.Forms.CheckBox
    Friend WithEvents grpRunSQLscript As System.Windows.Forms.GroupBox
    Friend WithEvents txtPastedSQL As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Also a RichTextBox despite its lbl prefix.
    ''' </summary>
    Friend WithEvents lblAccessDBMig As System.Windows.Forms.RichTextBox
    Friend WithEvents grpExecuteSQL As System.Windows.Forms.GroupBox
    Friend WithEvents txtExecuteSQL As System.Windows.Forms.TextBox
    Friend WithEvents rdDeleteDB As System.Windows.Forms.RadioButton
    Friend WithEvents rdoExecuteSQL As System.Windows.Forms.RadioButton
    Friend WithEvents btnRunOnActiveDB As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelPort As System.Windows.Forms.Label
    Friend WithEvents txtPortNo As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Radio buttons on the same container clear one another, so the rd and rdo buttons exclude
    ''' each other only where they share a parent.
    ''' </summary>
    Friend WithEvents rdAttachDB As System.Windows.Forms.RadioButton
    Friend WithEvents btnAction As System.Windows.Forms.Button
    Friend WithEvents RestoreDBname As System.Windows.Forms.TextBox
    Friend WithEvents frmAttachDB As System.Windows.Forms.GroupBox
    Friend WithEvents txtDbName As System.Windows.Forms.TextBox
    Friend WithEvents txtLdfFilePath As System.Windows.Forms.TextBox
    Friend WithEvents txtMdfFilePath As System.Windows.Forms.TextBox
    Friend WithEvents lbDBName As System.Windows.Forms.Label
    Friend WithEvents LbAttachLDF As System.Windows.Forms.Label
    Friend WithEvents LbAttachMDF As System.Windows.Forms.Label
    Friend WithEvents ChkLDFInclude As System.Windows.Forms.CheckBox
    Friend WithEvents BtBrowseLDFfile As System.Windows.Forms.Button
    Friend WithEvents BtBrowseMDFfile As System.Windows.Forms.Button
    Friend WithEvents BtAttachDB As System.Windows.Forms.Button
    Friend WithEvents lbDbPath As System.Windows.Forms.Label
    ''' <summary>
    ''' A single dialog field can be shared by more than one browse button, so its filter and file
    ''' name stay set from the previous use unless reset.
    ''' </summary>
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnAttachClose As System.Windows.Forms.Button
    Friend WithEvents lblPleaseWait As System.Windows.Forms.Label
    Friend WithEvents SecureDB As System.Windows.Forms.GroupBox
    Friend WithEvents Secure_Database As System.Windows.Forms.Button
    ''' <summary>
    ''' This pair and the Secure_Database button are the last controls declared. The rdo prefix
    ''' matches the other radio buttons above.
    ''' </summary>
    Friend WithEvents rdoDecrypt As System.Windows.Forms.RadioButton
    Friend WithEvents rdoEncrypt As System.Windows.Forms.RadioButton
End Class
