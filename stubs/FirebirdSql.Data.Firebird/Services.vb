' Stand-in for the old provider's services (FirebirdSql.Data.Firebird.Services): backup and
' restore handed on to FirebirdClient's FbBackup and FbRestore. File names reach Firebird with "/"
' separators.
Imports FbServices = FirebirdSql.Data.Services

Namespace FirebirdSql.Data.Firebird.Services

    Public Enum FbServiceState
        Closed = 0
        Open = 1
    End Enum

    <Flags>
    Public Enum FbBackupFlags
        IgnoreChecksums = 1
        IgnoreLimbo = 2
    End Enum

    <Flags>
    Public Enum FbRestoreFlags
        Replace = &H1000
        Create = &H2000
    End Enum

    Public Class FbBackupFile
        Public Property BackupFile As String
        Public Property BackupLength As Long

        Public Sub New(fileName As String, fileLength As Long)
            BackupFile = fileName
            BackupLength = fileLength
        End Sub

        Friend Function ToClient() As FbServices.FbBackupFile
            Return New FbServices.FbBackupFile(FbConnectionStringBuilder.HostPath(BackupFile), CInt(Math.Min(BackupLength, Integer.MaxValue)))
        End Function
    End Class

    Public Class FbBackupFileCollection
        Inherits List(Of FbBackupFile)

        Public Overloads Sub AddRange(files As IEnumerable)
            For Each f As FbBackupFile In files
                Add(f)
            Next
        End Sub

        Public Overloads Sub Remove(item As Object)
            If TypeOf item Is FbBackupFile Then MyBase.Remove(CType(item, FbBackupFile))
        End Sub
    End Class

    Public MustInherit Class FbService
        Inherits System.ComponentModel.Component

        Public Property ConnectionString As String
        Public Property Verbose As Boolean
        Public ReadOnly Property BackupFiles As New FbBackupFileCollection
        Public Property State As FbServiceState

        Protected MustOverride Sub Run()

        Protected Sub AddFiles(target As FbServices.FbBackupFileCollection)
            For Each f In BackupFiles
                target.Add(f.ToClient())
            Next
        End Sub

        ''' <summary>The same flags by name in the client's enumeration.</summary>
        Protected Shared Function ClientFlags(Of T)(flags As [Enum]) As T
            Return CType([Enum].Parse(GetType(T), flags.ToString()), T)
        End Function

        Public Sub Execute()
            State = FbServiceState.Open
            Try
                Run()
            Finally
                State = FbServiceState.Closed
            End Try
        End Sub
    End Class

    Public Class FbBackup
        Inherits FbService

        Public Property Options As FbBackupFlags

        Protected Overrides Sub Run()
            Dim svc As New FbServices.FbBackup(ConnectionString) With {.Verbose = Verbose, .Options = ClientFlags(Of FbServices.FbBackupFlags)(Options)}
            AddFiles(svc.BackupFiles)
            svc.Execute()
        End Sub
    End Class

    Public Class FbRestore
        Inherits FbService

        Public Property Options As FbRestoreFlags
        Public Property PageSize As Integer = 4096

        Protected Overrides Sub Run()
            Dim svc As New FbServices.FbRestore(ConnectionString) With {.Verbose = Verbose, .PageSize = PageSize, .Options = ClientFlags(Of FbServices.FbRestoreFlags)(Options)}
            AddFiles(svc.BackupFiles)
            svc.Execute()
        End Sub
    End Class

End Namespace
