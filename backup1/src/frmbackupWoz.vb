' Declares the state behind a multi-tab backup and restore form. That state includes wizard tab
' pages, navigation buttons, option controls, a CD/DVD burner ActiveX control, a
' System.Timers.Timer, Firebird backup and restore service objects with a connection string
' builder, and plain counters and flags shared by the form's handlers. The constructor runs the
' base Form constructor and then InitializeComponent. Dispose frees the designer's component
' container before handing off to the base class. Drive-type constants pair with the kernel32
' GetDriveType declaration so its integer result can be compared by name rather than by raw
' number.
#Region "Imports"
Imports System.IO
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Math
Imports System.Threading
Imports System.Management
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.AccessControl
Imports System.Xml.XPath
#End Region

Partial Public Class frmbackupWoz
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Instance field initializers such as TmpDir and the New on fback and fRestore run after
    ''' MyBase.New returns and before InitializeComponent, so those objects already exist when
    ''' InitializeComponent runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' disposing is True only on an explicit Dispose call; on the finalizer path, managed objects
    ''' are left untouched and only the base class cleanup runs.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' components stays Nothing when the designer added no container-owned components, so
            ' the check avoids a null reference during disposal.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Reached whatever disposing is, so the base Form always gets to release its own window
        ' handle and resources.
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TBMain As System.Windows.Forms.TabPage
    Friend WithEvents LOCALCD As System.Windows.Forms.TabPage
    Friend WithEvents TBRunBackup As System.Windows.Forms.TabPage
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdback As System.Windows.Forms.Button
    Friend WithEvents TBbackup As System.Windows.Forms.TabControl
    Friend WithEvents lblmessage As System.Windows.Forms.Label
    Friend WithEvents MagicCD As AxMCDBURNERCONLib.AxMCDBurner
    Friend WithEvents OptCDDVD As System.Windows.Forms.RadioButton
    Friend WithEvents OptLocal As System.Windows.Forms.RadioButton
    Friend WithEvents TbRestore As System.Windows.Forms.TabPage
    Friend WithEvents optSchedule As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread unless its SynchronizingObject
    ''' is set, so any handler that touches controls has to marshal back to the UI thread.
    ''' </summary>
    Friend WithEvents Timer1 As System.Timers.Timer
    Friend WithEvents optbackupnow As System.Windows.Forms.RadioButton
    Friend WithEvents tbschedule As System.Windows.Forms.TabPage
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents ChkSplit As System.Windows.Forms.CheckBox
    Friend WithEvents dtoncedate As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtFilename As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtLocation As System.Windows.Forms.TextBox
    Friend WithEvents cmdbrowse As System.Windows.Forms.Button
    Friend WithEvents cmbfilesize As System.Windows.Forms.ComboBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents pnlFileRestore As System.Windows.Forms.Panel
    Friend WithEvents pnlCDRestore As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtrestorepath As System.Windows.Forms.TextBox
    Friend WithEvents lbldatetime1 As System.Windows.Forms.Label
    Friend WithEvents lblfilename1 As System.Windows.Forms.Label
    Friend WithEvents lblfiledescription1 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cmbRestorepoint As System.Windows.Forms.ComboBox
    Friend WithEvents lbldatetime As System.Windows.Forms.Label
    Friend WithEvents lblfilename As System.Windows.Forms.Label
    Friend WithEvents lblfiledescription As System.Windows.Forms.Label
    Friend WithEvents PicStatusImage As System.Windows.Forms.PictureBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbdrivelist As System.Windows.Forms.ComboBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents pnlRestore As System.Windows.Forms.Panel
    Friend WithEvents lbldevicestat As System.Windows.Forms.Label
    Friend WithEvents OptRestoreCDDvd As System.Windows.Forms.RadioButton
    Friend WithEvents OptFileRestore As System.Windows.Forms.RadioButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents dtdatepick As System.Windows.Forms.DateTimePicker
    Friend WithEvents picmainstat As System.Windows.Forms.PictureBox
    Friend WithEvents pnlOnce As System.Windows.Forms.Panel
    Friend WithEvents lbldescription As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents chksunday As System.Windows.Forms.CheckBox
    Friend WithEvents optBackup As System.Windows.Forms.RadioButton
    Friend WithEvents chksaturday As System.Windows.Forms.CheckBox
    Friend WithEvents optRestore As System.Windows.Forms.RadioButton
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents chkfriday As System.Windows.Forms.CheckBox
    Friend WithEvents cbSpeed As System.Windows.Forms.ComboBox
    Friend WithEvents chkthursday As System.Windows.Forms.CheckBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents chkwednesday As System.Windows.Forms.CheckBox
    Friend WithEvents chktuesday As System.Windows.Forms.CheckBox
    Friend WithEvents chkmonday As System.Windows.Forms.CheckBox
    Friend WithEvents pnlWeekly As System.Windows.Forms.Panel
    Friend WithEvents cmbdayofmonth As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmdsplitCD As System.Windows.Forms.ComboBox
    Friend WithEvents pnlMonthly As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents dtstarttime As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmbschedule As System.Windows.Forms.ComboBox
    Friend WithEvents pnlSchedule As System.Windows.Forms.Panel
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents chkfinalize As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents chkerasecd As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CmbDevicelist As System.Windows.Forms.ComboBox
    Friend WithEvents lblmedia As System.Windows.Forms.Label
    Friend WithEvents cmberasetype As System.Windows.Forms.ComboBox
#End Region

    ''' <summary>
    ''' These values match the return codes of GetDriveType: 0 unknown, 1 no root directory, 2
    ''' removable, 3 fixed disk, 4 remote, 5 CD-ROM and 6 RAM disk.
    ''' </summary>
    Private Const Unknown As Integer = 0
    Private Const NoRootDrive As Integer = 1
    Private Const Removable As Integer = 2
    Private Const LocalDisk As Integer = 3
    Private Const Network As Integer = 4
    Private Const CD As Integer = 5
    Private Const RAMDrive As Integer = 6
    Private DeviceisBurning As Boolean = False
    Friend thbackup As System.Threading.Thread
    Private tmrCounter As Integer
    Private DataPrepared As Boolean = False
    Private StrBackupPath As String
    ''' <summary>
    ''' The alias binds the ANSI entry point. nDrive is a root path such as C:\ with its trailing
    ''' backslash, and the returned integer is one of the constants above.
    ''' </summary>
    Public Declare Function GetDriveType Lib "kernel32" Alias "GetDriveTypeA" (ByVal nDrive As String) As Integer
    ''' <summary>
    ''' Rnd returns a Single from 0 up to but not including 1, which is appended as text. A draw of
    ''' 0.25 yields the temp folder path followed by 0.25, with the decimal separator following the
    ''' current culture. The value is fixed once, when the form instance is constructed.
    ''' </summary>
    Private TmpDir As String = Path.GetTempPath & Rnd()
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Declared WithEvents together with New, so each service object is created along with the
    ''' form, and any Handles clauses on its events are attached at that moment.
    ''' </summary>
    Friend WithEvents fback As New FirebirdSql.Data.Firebird.Services.FbBackup
    Friend WithEvents fRestore As New FirebirdSql.Data.Firebird.Services.FbRestore
    Private ConnStr As New FirebirdSql.Data.Firebird.FbConnectionStringBuilder
    Private CurTaba As Short
    Private usrname As String
    Private strusrpassword As String
    Private SCHEDULED As Boolean = False
    Private strBackupFilePG As String = String.Empty
    Private IntPgbarMax As Long
    Private TotalFilestoBurn As Integer
    Private DiskCount As Integer
    Private FilesBurnedonDisk As Integer
    Private BackupFilename As String
    ''' <summary>
    ''' With an upper bound of 5, the array has six slots, indices 0 through 5.
    ''' </summary>
    Private rmDrives(5) As String
End Class
