' Stand-in for the CD/DVD burner ActiveX control (AxMCDBURNERCONLib.AxMCDBurner; a device, not to
' be had here): a Windows Forms control with the members that the wizard calls. Its devices are this
' host's CD drives as the kernel32 stand-in's GetDriveTypeA sees them (type 5), in
' Directory.GetLogicalDrives order; the medium is that drive's folder: ready when mounted, blocks of
' 2048 bytes from its free and total space, no session when it is empty. The compilation is kept in
' memory. The control is licensed through AuthorizationName and AuthorizationKey, and no key is
' valid for this stand-in: Burn and EraseDisc write nothing and report the refusal through
' OnWriteDone and OnEraseDone.
Namespace AxMCDBURNERCONLib

    Public Class _DMCDBurnerEvents_OnWriteDoneEvent
        Public failed As Boolean
        Public errorString As String

        Public Sub New(failed As Boolean, errorString As String)
            Me.failed = failed
            Me.errorString = errorString
        End Sub
    End Class

    Public Class _DMCDBurnerEvents_OnEraseDoneEvent
        Public failed As Boolean
        Public errorString As String

        Public Sub New(failed As Boolean, errorString As String)
            Me.failed = failed
            Me.errorString = errorString
        End Sub
    End Class

    Public Delegate Sub _DMCDBurnerEvents_OnWriteDoneEventHandler(sender As Object, e As _DMCDBurnerEvents_OnWriteDoneEvent)
    Public Delegate Sub _DMCDBurnerEvents_OnEraseDoneEventHandler(sender As Object, e As _DMCDBurnerEvents_OnEraseDoneEvent)

    Public Class AxMCDBurner
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private Declare Ansi Function GetDriveType Lib "kernel32" Alias "GetDriveTypeA" (ByVal nDrive As String) As Integer
        Private Const RefusedNumber As Integer = 100
        Private Const Refused As String = "The burner's authorization was refused: no key is valid for this device stand-in"

        Private device As String
        Private speed As Short
        Private lastError As String = ""
        Private ReadOnly folders As New List(Of String)
        Private ReadOnly files As New List(Of String)

        Public Event OnWriteDone As _DMCDBurnerEvents_OnWriteDoneEventHandler
        Public Event OnEraseDone As _DMCDBurnerEvents_OnEraseDoneEventHandler

        Public Property AuthorizationName As String
        Public Property AuthorizationKey As String
        Public Property OcxState As AxHost.State
        Public Property VolumeId As String
        Public Property JolietFileSystem As Boolean
        Public Property BurnProof As Boolean
        Public Property FinalizeDisc As Boolean
        Public Property ErrorNumber As Integer

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        ''' <summary>The roots of this host's CD drives, in GetLogicalDrives order.</summary>
        Private Shared Function Devices() As String()
            Return Directory.GetLogicalDrives().Where(Function(d) GetDriveType(d) = 5).ToArray()
        End Function

        Public Function DeviceName(index As Short) As String
            Dim all = Devices()
            Return If(index < all.Length, "CD/DVD writer " & all(index), "")
        End Function

        Public Sub SelectDevice(index As Short)
            Dim all = Devices()
            device = If(index >= 0 AndAlso index < all.Length, all(index), Nothing)
        End Sub

        Public ReadOnly Property DeviceIsBurner As Boolean
            Get
                Return device IsNot Nothing
            End Get
        End Property

        Public Function TestUnitReady() As Boolean
            Return device IsNot Nothing AndAlso GetDriveType(device) = 5 AndAlso Directory.Exists(device)
        End Function

        Public ReadOnly Property TotalBlocksOnDisc As Long
            Get
                Return If(TestUnitReady(), New DriveInfo(device).TotalSize \ 2048, 0)
            End Get
        End Property

        Public ReadOnly Property FreeBlocksOnDisc As Long
            Get
                Return If(TestUnitReady(), New DriveInfo(device).AvailableFreeSpace \ 2048, 0)
            End Get
        End Property

        Public ReadOnly Property SessionsOnDisc As Short
            Get
                Return If(TestUnitReady() AndAlso Directory.EnumerateFileSystemEntries(device).Any(), 1S, 0S)
            End Get
        End Property

        Public ReadOnly Property Writeable As Boolean
            Get
                Return FreeBlocksOnDisc > 0
            End Get
        End Property

        Public ReadOnly Property Erasable As Boolean
            Get
                Return TestUnitReady()
            End Get
        End Property

        ''' <summary>1 for a CD, 4 for a DVD (more than a CD's 700 MB).</summary>
        Public ReadOnly Property DiscIs As Short
            Get
                Return If(TotalBlocksOnDisc * 2048 > 700L * 1024 * 1024, 4S, 1S)
            End Get
        End Property

        Public ReadOnly Property MaxWriteSpeed As Short
            Get
                Return If(DiscIs >= 4, 16S, 48S)
            End Get
        End Property

        Public Property WriteSpeed As Short
            Get
                Return speed
            End Get
            Set(value As Short)
                speed = Math.Min(value, MaxWriteSpeed)
            End Set
        End Property

        Public Sub EjectMedium()
        End Sub

        Public Sub LoadMedium()
        End Sub

        Public Sub UnlockMedium()
        End Sub

        Public Sub ClearAll()
            folders.Clear()
            files.Clear()
        End Sub

        ''' <summary>The entries already on the disc stay in the compilation.</summary>
        Public Function ImportSession(session As Short, path As String) As Integer
            Return If(TestUnitReady(), 1, 0)
        End Function

        Public Function CreateDir(parent As String, name As String) As Boolean
            folders.Add(parent.TrimEnd("\"c) & "\" & name)
            Return True
        End Function

        Public Function InsertFileW(folder As String, file As String) As Boolean
            If Not System.IO.File.Exists(file) Then Return False
            files.Add(folder & "|" & file)
            Return True
        End Function

        Public Sub Prepare()
        End Sub

        Public Function Burn() As Boolean
            Refuse(Sub() RaiseEvent OnWriteDone(Me, New _DMCDBurnerEvents_OnWriteDoneEvent(True, Refused)))
            Return False
        End Function

        Public Function EraseDisc(quick As Boolean) As Boolean
            Refuse(Sub() RaiseEvent OnEraseDone(Me, New _DMCDBurnerEvents_OnEraseDoneEvent(True, Refused)))
            Return False
        End Function

        Public Function ErrorString() As String
            Return lastError
        End Function

        ''' <summary>Records the refusal and reports it on the control's own thread, as the control's events come.</summary>
        Private Sub Refuse(report As Action)
            ErrorNumber = RefusedNumber
            lastError = Refused
            If IsHandleCreated Then BeginInvoke(report) Else report()
        End Sub
    End Class

End Namespace

Namespace MCDBURNERCONLib
End Namespace
