' Stand-in for the main application DHE (dhe.exe), which is not in this repository: sets up on this
' machine what it would have set up for the parts. The registry keys, the repository databases
' db/docsdb.fdb and "DV Docs/docsdb.fdb" under Apppath made from schema/docsdb.sql with one cabinet
' and one drawer (a database that is there already is kept), and intl/fbintl.dll (a blank
' placeholder). Usage: DheSetup.exe <Apppath> <schema file>
Imports FirebirdSql.Data.FirebirdClient

Public Module DheSetup

    Public Sub Main(args() As String)
        Setup(Path.GetFullPath(args(0)), args(1))
        Console.WriteLine("DHE set up in " & Path.GetFullPath(args(0)))
    End Sub

    Public Sub Setup(apppath As String, schemaFile As String)
        Using k = Registry.CurrentUser.CreateSubKey("Software\IXTETOR")
            k.SetValue("Apppath", apppath)
            k.SetValue("BackupLocation", "")
            k.SetValue("RestoreLocation", "")
            k.SetValue("MainAPP", "0")
        End Using
        Registry.CurrentUser.CreateSubKey("Software\EDA").SetValue("Apppath", apppath)
        For Each host In {"word", "excel", "PowerPoint"}
            Using k = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\" & host & "\Addins\Dheaddins.Connect")
                k.SetValue("Description", "dhe addins")
                k.SetValue("LoadBehavior", 3)
            End Using
        Next
        For Each folder In {"db", "DV Docs"}
            Dim database = Path.Combine(apppath, folder, "docsdb.fdb")
            If Not File.Exists(database) Then CreateDatabase(database, schemaFile)
        Next
        Directory.CreateDirectory(Path.Combine(apppath, "intl"))
        If Not File.Exists(Path.Combine(apppath, "intl", "fbintl.dll")) Then File.WriteAllBytes(Path.Combine(apppath, "intl", "fbintl.dll"), New Byte() {})
    End Sub

    Public Function ConnectionString(database As String) As String
        Return New FbConnectionStringBuilder With {.Database = database, .UserID = "SYSDBA", .Password = "masterkey",
            .ServerType = FbServerType.Embedded, .ClientLibrary = "libfbclient.so.2", .Pooling = False, .Dialect = 3}.ToString()
    End Function

    Private Sub CreateDatabase(database As String, schemaFile As String)
        Directory.CreateDirectory(Path.GetDirectoryName(database))
        FbConnection.CreateDatabase(ConnectionString(database), 8192, False, False)
        Using conn As New FbConnection(ConnectionString(database))
            conn.Open()
            Dim lines = File.ReadAllLines(schemaFile).Where(Function(l) Not l.StartsWith("--"))
            For Each statement In String.Join(vbLf, lines).Split(";"c)
                If statement.Trim() <> "" Then Run(conn, statement)
            Next
            Run(conn, "insert into cabinet (cabinetid, cabinetname) values (@id, @name)", "CAB000000000001", "My Cabinet")
            Run(conn, "insert into drawer (drawerid, cabinetid, drawername) values (@id, @cabinet, @name)", "DRW000000000001", "CAB000000000001", "My Drawer")
            Run(conn, "insert into folderstructure (folderid, folderheader, foldername, folderfooter, folderdeleteflg, folderdesc) values (@id, @header, @name, @footer, 0, '')",
                "FDR000000000001", "DRW000000000001", "My Drawer", "DRW000000000001")
        End Using
    End Sub

    ''' <summary>Runs a statement with its @parameters taken in order from values.</summary>
    Public Sub Run(conn As FbConnection, sql As String, ParamArray values() As Object)
        Using cmd As New FbCommand(sql, conn)
            Dim names = System.Text.RegularExpressions.Regex.Matches(sql, "@\w+")
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue(names(i).Value, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Module
