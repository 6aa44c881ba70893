' Stand-in for the COM class Scripting.FileSystemObject (scrrun.dll; there is no COM here): the
' members that the parts call, done with System.IO on this host.
Namespace Scripting

    Public Class FileSystemObjectClass
        Public Function FileExists(path As String) As Boolean
            Return System.IO.File.Exists(path)
        End Function

        Public Function FolderExists(path As String) As Boolean
            Return Directory.Exists(path)
        End Function

        Public Function GetFile(path As String) As File
            If Not System.IO.File.Exists(path) Then Throw New FileNotFoundException("File not found", path)
            Return New File(path)
        End Function
    End Class

    Public Class File
        Private ReadOnly info As FileInfo

        Friend Sub New(path As String)
            info = New FileInfo(path)
        End Sub

        Public ReadOnly Property Size As Object
            Get
                Return info.Length
            End Get
        End Property
    End Class

End Namespace
