' Stand-in for the main application DHE (dhe.exe), which is not in this repository: sets up on this
' machine what it would have set up for the parts. The registry keys, the repository databases
' db/docsdb.fdb and "DV Docs/docsdb.fdb" under Apppath made from schema/docsdb.sql with one cabinet
' and one drawer (a database that is there already is kept), and intl/fbintl.dll (a blank
' placeholder). Registry values set already are kept, but Apppath: the folder set up. Prints it.
' Usage: DheSetup.exe <Apppath, or "" for the registry's Apppath, else ~/DHE> <schema file>
Imports FirebirdSql.Data.FirebirdClient

Public Module DheSetup

    Public Sub Main(args() As String)
        Dim apppath = Path.GetFullPath(If(args(0) <> "", args(0), If(Registry.GetValue("HKEY_CURRENT_USER\Software\IXTETOR", "Apppath", Nothing),
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "DHE"))))
        Setup(apppath, args(1))
        Console.WriteLine(apppath)
    End Sub

    ''' <summary>Writes a first value where the key has none.</summary>
    Private Sub SetFirst(k As RegistryKey, name As String, value As Object)
        If k.GetValue(name) Is Nothing Then k.SetValue(name, value)
    End Sub

    Public Sub Setup(apppath As String, schemaFile As String)
        Using k = Registry.CurrentUser.CreateSubKey("Software\IXTETOR")
            k.SetValue("Apppath", apppath)
            SetFirst(k, "BackupLocation", "")
            SetFirst(k, "RestoreLocation", "")
            SetFirst(k, "MainAPP", "0")
        End Using
        Registry.CurrentUser.CreateSubKey("Software\EDA").SetValue("Apppath", apppath)
        For Each host In {"word", "excel", "PowerPoint"}
            Using k = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\" & host & "\Addins\Dheaddins.Connect")
                SetFirst(k, "Description", "dhe addins")
                SetFirst(k, "LoadBehavior", 3)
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
