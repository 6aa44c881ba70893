''' <summary>
''' Creates a native window at construction, setting only its caption, and keeps that window handle
''' until Dispose destroys it.
''' </summary>
Public Class clsWindowMessaging
    Inherits NativeWindow
    Implements IDisposable

    ''' <summary>
    ''' Window title set in the constructor; a lookup by window name must match this text exactly.
    ''' </summary>
    Const VBNET_WINDOWTITLE_SERVER = "VBNET-MessageServer"

    Private Declare Ansi Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As IntPtr
    Private Declare Ansi Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Long
    Private Declare Ansi Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As IntPtr, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

    Public sub new
        Dim params As new CreateParams
        With params
            .Caption = VBNET_WINDOWTITLE_SERVER
        End With
        ' The handle is created here, so a later Dispose sees a nonzero Handle and destroys it.
        Me.CreateHandle(params)
    End sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Skip the destroy when no handle is attached, such as on a second Dispose call.
        If Not Me.Handle.Equals(IntPtr.Zero) Then
            Me.DestroyHandle()
        End If
    End Sub

End Class
