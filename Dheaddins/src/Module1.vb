' Opens a shared embedded Firebird database connection using a folder path read from the per-user
' registry, signals another window through a registered window message, and builds the next
' sequential prefixed ID for a table column. The module-level conn is opened by openDBConnection
' and then reused by GetMaxNo, so openDBConnection must run first.
Imports System
Imports System.IO
Imports System.Data
Imports System.Drawing.Bitmap
Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports FirebirdSql.Data.Firebird

Module Module1
    Public flg As Boolean
    Public dataadp As FirebirdSql.Data.Firebird.FbDataAdapter
    ''' <summary>
    ''' Shared by every query in this module; it stays open after openDBConnection succeeds and
    ''' nothing here closes it.
    ''' </summary>
    Public conn As New FirebirdSql.Data.Firebird.FbConnection
    Public objProcess As New System.Diagnostics.Process()
    Public fs As FileStream
    Public ds As New Data.DataSet
    Public DHETitle As String = "Docsvault Home Edition"
    Public oHostApp As Object
    Public Declare Function SendMessage Lib "USER32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal Msg As IntPtr, ByVal wParam As Integer, ByVal lParam As Integer) As Long
    Private Const VBNET_WINDOWTITLE_SERVER As String = "VBNET-MessageServer"
    Private Declare Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As IntPtr
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Private hwndTarget As IntPtr = IntPtr.Zero
    Private MessageId As System.IntPtr = IntPtr.Zero
    Private memPointer As System.IntPtr = IntPtr.Zero
    Public bolcheckextention As Boolean

    Public Function openDBConnection(Optional ByVal retry As Boolean = True)

        Dim strconn As New FirebirdSql.Data.Firebird.FbConnectionStringBuilder

        Try

            ' If the key is absent, OpenSubKey returns Nothing and the resulting exception lands
            ' in the Catch below.
            Dim apppath As String = Registry.CurrentUser.OpenSubKey("Software\IXTETOR", False).GetValue("Apppath")
            strconn.Database = apppath & "\db\docsdb.fdb"
            strconn.UserID = "SYSDBA"
            strconn.Password = "masterkey"
            strconn.ServerType = FirebirdSql.Data.Firebird.FbServerType.Embedded
            strconn.Dialect = 3
            conn.ConnectionString = strconn.ToString
            ' Check Intl directory Exist or Not in Webofficeserver startup folder

            Dim Startdir As String = Application.StartupPath

            ' The intl library is copied from the install folder only when the startup folder has
            ' no intl directory; an existing directory's contents are not checked.
            If Not Directory.Exists(Startdir & "\intl") Then
                Directory.CreateDirectory(Startdir & "\intl")
                File.Copy(apppath & "\intl\fbintl.dll", Startdir & "\intl\fbintl.dll")
            End If
            conn.Open()
        Catch ex As Exception
            ' Error 5 signals the main window with 1 and retries the open once; any other error, or
            ' a second failure, is shown.
            If Err.Number = 5 And retry Then
                SendMessageTomainform(1)
                openDBConnection(False)
            Else
                MsgBox(ex.Message, MsgBoxStyle.Critical, DHETitle)
            End If
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Does nothing when no top-level window has the server title; wParam is always 2 and lParam
    ''' carries num, and any exception is swallowed.
    ''' </summary>
    Public Sub SendMessageTomainform(ByVal num As Integer)
        Try

            hwndTarget = VBNET_WindowHandle

            If Not hwndTarget.Equals(IntPtr.Zero) Then
                ' The message id comes from registering the same string used as the window title,
                ' so the receiving window must register that string too to recognise it.
                MessageId = RegisterWindowMessage(VBNET_WINDOWTITLE_SERVER)
                SendMessage(hwndTarget, MessageId, 2, num)

            End If
        Catch ex As Exception

        End Try
    End Sub

    Public ReadOnly Property VBNET_WindowHandle() As IntPtr
        Get
            Return FindWindow(Nothing, VBNET_WINDOWTITLE_SERVER)
        End Get
    End Property
    Public Function GetMaxNo(ByRef fld As String, ByRef tb As String, ByRef PFix As String, ByVal IntIdLength As Int16) As String
        Dim MaxId As String
        Dim cmd1 As New FirebirdSql.Data.Firebird.FbCommand("select max(" & fld & ") from " & tb, conn)

        Dim tempmax As String
        Dim bs As String = "000000000000000"

        Try

            ' ExecuteScalar runs twice here; a NULL maximum, as on an empty table, gives "" and
            ' numbering starts at 1.
            tempmax = IIf(IsDBNull(cmd1.ExecuteScalar), "", cmd1.ExecuteScalar)

            If tempmax <> "" Then
                ' The first three characters are dropped as the prefix, so the prefix is taken to
                ' be three long; for example, max "DOC00042" gives 42 + 1 = "43".
                tempmax = CStr(Val(CDbl(Right(tempmax, Len(tempmax) - 3)) + 1))
            Else
                tempmax = "1"
            End If
            ' Left-pads with zeros to IntIdLength - 3 digits: with IntIdLength 8, "43" becomes
            ' "00043" and the ID is PFix & "00043". After an error the message is shown and
            ' Nothing is returned.
            tempmax = Right(bs & tempmax, IntIdLength - 3)
            MaxId = PFix & tempmax
        Catch ex As Exception
            MessageBox.Show(Err.Number & "   " & Err.Description, "GetMaxNo")
        Finally
            cmd1.Dispose()
        End Try
        GetMaxNo = MaxId

    End Function
    Public Structure dataSend
        Public fid As String
        Public fanme As String
    End Structure

End Module
