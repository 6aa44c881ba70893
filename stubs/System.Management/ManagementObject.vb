' Stand-in for WMI's System.Management.ManagementObject, for "win32_logicaldisk.deviceid='X'" only:
' on this host a drive is a mount point, the one whose root is the longest prefix of the device id.
' FreeSpace is that mount's free space for the user, DriveType what the kernel32 stand-in's
' GetDriveTypeA says of it (3 fixed, 4 network, 5 CD, 6 RAM disk).
Namespace System.Management

    Public Class ManagementException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ManagementObject
        Private Declare Ansi Function GetDriveType Lib "kernel32" Alias "GetDriveTypeA" (ByVal nDrive As String) As Integer

        Private ReadOnly deviceId As String
        Private root As String

        Public Sub New(path As String)
            deviceId = Text.RegularExpressions.Regex.Match(path, "deviceid='([^']*)'", Text.RegularExpressions.RegexOptions.IgnoreCase).Groups(1).Value
        End Sub

        Public Sub [Get]()
            Dim roots = File.ReadAllLines("/proc/mounts").Select(Function(l) l.Split(" "c)(1).Replace("\040", " "))
            root = roots.Where(Function(r) deviceId.StartsWith(r)).OrderByDescending(Function(r) r.Length).FirstOrDefault()
            If deviceId = "" OrElse root Is Nothing Then Throw New ManagementException("Not found")
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Select Case propertyName.ToLowerInvariant()
                    Case "freespace"
                        Return CULng(New DriveInfo(root).AvailableFreeSpace)
                    Case "drivetype"
                        Return CUInt(GetDriveType(root))
                    Case Else
                        Throw New ManagementException("Not found")
                End Select
            End Get
        End Property
    End Class

End Namespace
