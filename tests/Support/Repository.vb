Imports FirebirdSql.Data.FirebirdClient

''' <summary>
''' Test helper: a repository of its own under a temporary Apppath, set up by the DHE stand-in,
''' and a running process named DHE while Running is True.
''' </summary>
Public Class Repository
    Implements IDisposable

    Public ReadOnly Apppath As String = Path.Combine(Path.GetTempPath(), "repo" & Guid.NewGuid().ToString("N"))
    ''' <summary>The database that Rows and Execute use: "db" or "DV Docs".</summary>
    Public Database As String = "db"
    Private dhe As Process

    Public Sub New(Optional running As Boolean = True)
        Dim schema = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "schema", "docsdb.sql")
        ' A new user's registry, since the stand-in keeps the values that it finds.
        For Each key In {"Software\IXTETOR", "Software\EDA", "Software\Microsoft\Office"}
            Registry.CurrentUser.DeleteSubKeyTree(key, False)
        Next
        DheSetup.DheSetup.Setup(Apppath, schema)
        If running Then
            File.Copy("/bin/sleep", Path.Combine(Apppath, "DHE"))
            dhe = Process.Start(Path.Combine(Apppath, "DHE"), "300")
        End If
    End Sub

    ''' <summary>The rows of a query, each as name -> value.</summary>
    Public Function Rows(sql As String) As List(Of Dictionary(Of String, Object))
        Dim result As New List(Of Dictionary(Of String, Object))
        Using conn As New FbConnection(DheSetup.DheSetup.ConnectionString(Path.Combine(Apppath, Database, "docsdb.fdb")))
            conn.Open()
            Using r = New FbCommand(sql, conn).ExecuteReader()
                While r.Read()
                    result.Add(Enumerable.Range(0, r.FieldCount).ToDictionary(Function(i) r.GetName(i).ToLowerInvariant(), Function(i) r.GetValue(i)))
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>Runs a statement with its @parameters taken in order from values.</summary>
    Public Sub Execute(sql As String, ParamArray values() As Object)
        Using conn As New FbConnection(DheSetup.DheSetup.ConnectionString(Path.Combine(Apppath, Database, "docsdb.fdb")))
            conn.Open()
            DheSetup.DheSetup.Run(conn, sql, values)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If dhe IsNot Nothing Then dhe.Kill() : dhe.WaitForExit()
        Directory.Delete(Apppath, True)
    End Sub
End Class
