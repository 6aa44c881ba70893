' Starts the program from its command line: the arguments are stored in a shared collection, and
' the frmAddins dialog is shown only while a process named DHE is running, after an embedded
' Firebird database is opened. The database path comes from an install folder read from the
' registry. The module-level connection conn is shared, so openDBConnection must succeed before
' GetMaxNo can query. On certain open failures a window found by title is sent a registered
' message and the open is retried once.
Imports FirebirdSql.Data.Firebird
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports Microsoft.Win32
Module StartupModule

#Region "Custom Windows Message Declarations"
    Public Const VBNET_WINDOWTITLE_SERVER As String = "VBNET-MessageServer"


    Private Declare Auto Function SetProcessWorkingSetSize Lib "kernel32.dll" Alias "SetProcessWorkingSetSize" (ByVal procHandle As IntPtr, ByVal min As Int32, ByVal max As Int32) As Boolean

    ' Declarations for VBNET
    '
    'Retrieve a window handle by window class name
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As String, _
                                                                          ByVal lpWindowName As String) As IntPtr
    'Send a standard Windows message to a window
    'We named this function exactly the same as the Windows API function.
    Public Declare Function SendMessage Lib "USER32" Alias "SendMessageA" (ByVal hWnd As IntPtr, _
                                                                     ByVal Msg As IntPtr, _
                                                                     ByVal wParam As Integer, _
                                                                     ByVal lParam As Integer) As Long
    Private Declare Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As IntPtr
    Private hwndTarget As IntPtr
    Private MessageId As IntPtr
    Public objProcess As New Process
    Public oHostApp As Object

    ''' <summary>
    ''' Two-dimensional array indexed 0 to 50 by 0 to 1, giving 51 rows of two strings.
    ''' </summary>
    Public strfile(50, 1) As String
    Public conn As New FbConnection
    Public idx As Integer
    Public flg As Boolean
    Public dataadp As FbDataAdapter
    Public fs As FileStream
    Public collFolder As New Collection
    Public ds As New DataSet

#End Region ' Custom Windows Message Declarations

    <STAThread()> _
    Public Function Main(ByVal CmdArgs() As String) As Integer
        Dim i As Integer
        Dim f As frmAddins
        Try
            f = New frmAddins
            ' The Collection is 1-based, so removing index Count drops the last item each pass
            ' until it is empty; the new arguments are then appended in order.
            While collFolder.Count > 0
                collFolder.Remove(collFolder.Count)
            End While
            For i = 0 To UBound(CmdArgs)
                collFolder.Add(CmdArgs(i))
            Next
            Dim _dhe As Process() = Process.GetProcessesByName("DHE")
            If (_dhe.GetLength(0) > 0) Then
                openDBConnection()
                f.ShowDialog()
            Else
                MessageBox.Show("You cannot send file to Melranex Repository while Melranex Home Edition is not running", "Melranex Home Edition", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString())
        End Try
    End Function

    Public Function openDBConnection(Optional ByVal retry As Boolean = True)
        Try

            Dim connstr As New FirebirdSql.Data.Firebird.FbConnectionStringBuilder
            Dim pathstr As String
            ' The Apppath value under the current user's key gives the install folder, and the
            ' database file is in its db subfolder.
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\EDA", False)
                pathstr = CType(key.GetValue("Apppath"), String)
            End Using
            connstr.Database = pathstr & "\db\docsdb.fdb"
            connstr.UserID = "SYSDBA"
            connstr.Password = "masterkey"
            ' The embedded server type runs the engine inside this process, so no separate server
            ' is contacted.
            connstr.ServerType = FbServerType.Embedded
            connstr.Dialect = 3
            conn.ConnectionString = connstr.ToString

            Dim startpath As String = Application.StartupPath
            ' The copy runs only when the intl folder is newly created; an existing folder without
            ' the DLL is left as it is.
            If Directory.Exists(startpath & "\intl") = False Then
                Directory.CreateDirectory(startpath & "\intl")
                File.Copy(pathstr & "\intl\fbintl.dll", startpath & "\intl\fbintl.dll")
            End If

            conn.Open()
        Catch ex As Exception
            ' Error number 5 signals the main window and retries the open once; any other error,
            ' or a second failure, is shown.
            If Err.Number = 5 And retry Then
                SendMessageTomainform(1)
                openDBConnection(False)
            Else
                MessageBox.Show(ex.Message, "openDBConnection")
            End If
        End Try
    End Function

    Public Sub SendMessageTomainform(ByVal num As Integer)
        ' When no window has that title, the handle is zero and nothing is sent.
        hwndTarget = VBNET_WindowHandle()
        If Not IntPtr.Zero.Equals(hwndTarget) Then
            ' The message id is registered from the same string as the window title, so any
            ' process registering that name gets the same id.
            MessageId = RegisterWindowMessage(VBNET_WINDOWTITLE_SERVER)
            SendMessage(hwndTarget, MessageId, 2, num)
        End If
    End Sub

    ReadOnly Property VBNET_WindowHandle() As IntPtr
        Get
            Return FindWindow(vbNullString, VBNET_WINDOWTITLE_SERVER)
        End Get
    End Property

    Public Function GetMaxNo(ByRef fld As String, ByRef tb As String, ByRef PFix As String, ByVal IntIdLength As Short) As String

        Dim Cmd As New FbCommand("select max(" & fld & ") from " & tb, conn)
        Dim IdText As String
        Dim s As String = "000000000000000"

        ' Any failure here is shown and makes the function return Nothing.
        Try
            IdText = CType(IIf(IsDBNull(Cmd.ExecuteScalar), "", Cmd.ExecuteScalar), String)
            If IdText <> "" Then    'If maximum id is not nothing then 
                ' The first three characters are stripped, whatever the length of PFix. For
                ' example, a maximum of "DOC000041" gives "000041", then 41 + 1 = 42.
                IdText = Val(CDbl(Microsoft.VisualBasic.Right(IdText, Len(IdText) - 3)) + 1) 'then adds "1" with it
            Else
                IdText = "1"
            End If
            ' Left-pads with zeros to IntIdLength - 3 digits: with a length of 9, "42" becomes
            ' "000042" and the result is PFix & "000042". An empty table gives "000001".
            IdText = Right(s & IdText, IntIdLength - 3)
            GetMaxNo = PFix & IdText
        Catch ex As Exception
            MessageBox.Show(Err.Number & "   " & Err.Description, "GetMaxNo")
        Finally
            Cmd.Dispose()
        End Try

    End Function

    Public Sub optimizeMemory()
        Try

            Dim myProcess As Process
            myProcess = Process.GetCurrentProcess()
            ' Passing -1 for both sizes asks Windows to trim the process working set; any error is
            ' ignored.
            SetProcessWorkingSetSize(myProcess.Handle, -1, -1)
        Catch ex As Exception
        End Try
    End Sub

End Module
