Imports howto_net_list_command_line_arguments

Public Class ImporterTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder under the temp path, because xUnit builds a new instance of
    ''' this class for every test and calls Dispose after it.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "send" & Guid.NewGuid().ToString("N"))
    Private repo As Repository

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(work, "Photos", "2020", "May"))
        Directory.CreateDirectory(Path.Combine(work, "Photos", "2021"))
        File.WriteAllText(Path.Combine(work, "Photos", "a.txt"), "alpha")
        File.WriteAllText(Path.Combine(work, "Photos", "2020", "b.txt"), "bravo")
        File.WriteAllText(Path.Combine(work, "Photos", "2020", "May", "c.txt"), "charlie")
        File.WriteAllBytes(Path.Combine(work, "Photos", "2021", "empty.dat"), New Byte() {})
        File.WriteAllText(Path.Combine(work, "single.txt"), "single")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The repository is disposed before its folder is deleted.
        If repo IsNot Nothing Then repo.Dispose()
        Directory.Delete(work, True)
    End Sub

    ''' <summary>The Windows form of a path under the work folder, as the Send To menu passes it.</summary>
    Private Function Arg(relative As String) As String
        ' Every "/" becomes "\", including those already in work; for example, "/tmp/sendx" with
        ' "Photos" gives "\tmp\sendx\Photos".
        Return (work & "/" & relative).Replace("/", "\")
    End Function

    ''' <summary>Runs the importer; on its dialog, expands down the given node texts, selects the last and clicks OK.</summary>
    Private Function Import(nodePath As String(), args As String(), ParamArray answers() As String) As ModalDialogs
        ' The caller reads Seen from the returned object after End Using has disposed it.
        Using dialogs As New ModalDialogs(answers)
            dialogs.OnForm = Sub(f)
                                 ModalDialogs.SelectNode(f, nodePath)
                                 CType(f.Controls.Find("cmdSave", True)(0), Button).PerformClick()
                             End Sub
            StartupModule.Main(args)
            Return dialogs
        End Using
    End Function

    Private Function Folder(name As String) As Dictionary(Of String, Object)
        ' Single throws unless exactly one row has that name, so a folder imported twice would
        ' fail here.
        Return repo.Rows("select * from folderstructure").Single(Function(r) CStr(r("foldername")) = name)
    End Function

    Private Function FileRow(name As String) As Dictionary(Of String, Object)
        Return repo.Rows("select * from container").Single(Function(r) CStr(r("filename")) = name)
    End Function

    <Fact>
    Public Sub WithoutTheMainApplicationRunningOnlyTheMessageIsShown()
        repo = New Repository(running:=False)
        Dim dialogs = Import({"My Cabinet", "My Drawer"}, {Arg("single.txt")})
        ' Exactly one message is seen, and nothing reaches the container table.
        Assert.Contains(": You cannot send file to ", dialogs.Seen.Single())
        Assert.EndsWith(" is not running", dialogs.Seen.Single())
        Assert.Empty(repo.Rows("select * from container"))
    End Sub

    <Fact>
    Public Sub ImportsFolderTreeAndSingleFileUnderTheChosenDrawer()
        repo = New Repository()
        Dim dialogs = Import({"My Cabinet", "My Drawer"}, {Arg("Photos"), Arg("single.txt")})
        Assert.Empty(dialogs.Seen)
        Dim photos = Folder("Photos"), y2020 = Folder("2020"), may = Folder("May"), y2021 = Folder("2021")
        ' A folder's folderheader is its parent's folderfooter, and the top imported folder hangs
        ' on the drawer id itself.
        Assert.Equal("DRW000000000001", photos("folderheader"))
        Assert.Equal(photos("folderfooter"), y2020("folderheader"))
        Assert.Equal(photos("folderfooter"), y2021("folderheader"))
        Assert.Equal(y2020("folderfooter"), may("folderheader"))
        Assert.All({photos, y2020, may, y2021}, Sub(r) Assert.StartsWith("FFI", CStr(r("folderfooter"))))
        ' The four imported folders each need their own FFI footer, and the remaining rows add one
        ' more distinct value, giving 5.
        Assert.Equal(5, repo.Rows("select distinct folderfooter from folderstructure").Count)

        ' A file passed directly as an argument lands in the FDR000000000001 row, while files
        ' inside Photos keep the folder they sit in on disk.
        Dim expected = New Dictionary(Of String, Object) From {
            {"single.txt", "FDR000000000001"}, {"a.txt", photos("folderid")}, {"b.txt", y2020("folderid")},
            {"c.txt", may("folderid")}, {"empty.dat", y2021("folderid")}}
        Assert.Equal(5, repo.Rows("select * from container").Count)
        For Each pair In expected
            Dim row = FileRow(pair.Key)
            ' Finds the source file by name anywhere under work, so its bytes can be compared with
            ' what was stored.
            Dim onDisk = File.ReadAllBytes(Directory.GetFiles(work, pair.Key, SearchOption.AllDirectories).Single())
            Assert.Equal(pair.Value, row("folderid"))
            Assert.StartsWith("FLE", CStr(row("fileid")))
            ' The zero-length empty.dat may be stored as DBNull, which counts as no bytes.
            Assert.Equal(onDisk, If(TypeOf row("filestorage") Is DBNull, New Byte() {}, CType(row("filestorage"), Byte())))
            ' Both sides are widened to Long so the check does not depend on the integer type the
            ' column returns.
            Assert.Equal(CLng(onDisk.Length), CLng(row("filesize")))
        Next
    End Sub

    <Fact>
    Public Sub ASingleFileFromAnotherFolderLeavesTheChosenFolderFilesInTheirFolders()
        repo = New Repository()
        ' The loose file lives outside work, so it shares no parent with Photos; the Finally
        ' removes it even if the import throws.
        Dim other = Path.Combine(Path.GetTempPath(), "o" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(other)
        File.WriteAllText(Path.Combine(other, "loose.txt"), "loose")
        Try
            Import({"My Cabinet", "My Drawer"}, {Arg("Photos"), (other & "/loose.txt").Replace("/", "\")})
        Finally
            Directory.Delete(other, True)
        End Try
        Assert.Equal("FDR000000000001", FileRow("loose.txt")("folderid"))
        Assert.Equal(Folder("Photos")("folderid"), FileRow("a.txt")("folderid"))
        Assert.Equal(Folder("May")("folderid"), FileRow("c.txt")("folderid"))
    End Sub

    <Fact>
    Public Sub AFileThatCannotBeReadIsReportedAndTheDialogCloses()
        repo = New Repository()
        ' lost.txt exists when Main receives its path but is deleted inside OnForm, before OK is
        ' clicked, so reading it fails during the import.
        Dim gone = Path.Combine(work, "gone")
        Directory.CreateDirectory(gone)
        File.WriteAllText(Path.Combine(gone, "lost.txt"), "lost")
        Using dialogs As New ModalDialogs()
            dialogs.OnForm = Sub(f)
                                 ModalDialogs.SelectNode(f, {"My Cabinet", "My Drawer"})
                                 Directory.Delete(gone, True)
                                 CType(f.Controls.Find("cmdSave", True)(0), Button).PerformClick()
                             End Sub
            StartupModule.Main({Arg("gone\lost.txt")})
            ' The one message names the file that could not be read, and no row is written for it.
            Assert.Contains("lost.txt", dialogs.Seen.Single())
        End Using
        Assert.Empty(repo.Rows("select * from container"))
    End Sub

    <Fact>
    Public Sub OpenDBConnectionShowsWhyItFailedAndRetriesOnlyOnce()
        repo = New Repository()
        ' Without the database file the first open fails, and the message must name docsdb.fdb.
        File.Delete(Path.Combine(repo.Apppath, "db", "docsdb.fdb"))
        Using dialogs As New ModalDialogs()
            StartupModule.openDBConnection()
            Assert.Contains("docsdb.fdb", dialogs.Seen.Single())
            ' After the Software\EDA key is removed, the second call adds exactly one more
            ' message, for a count of 2.
            Registry.CurrentUser.DeleteSubKeyTree("Software\EDA")
            StartupModule.openDBConnection()
            Assert.Equal(2, dialogs.Seen.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ImportsIntoAChosenFolderAndOkIsEnabledOnlyOnDrawersAndFolders()
        repo = New Repository()
        ' Importing Photos\2021 alone puts a 2021 folder directly under My Drawer, so that folder
        ' is drawer.Nodes(0) below.
        Import({"My Cabinet", "My Drawer"}, {Arg("Photos\2021")})
        Dim enabled As New List(Of Boolean)
        Using dialogs As New ModalDialogs()
            dialogs.OnForm = Sub(f)
                                 Dim tree = CType(f.Controls.Find("tvfolder", True)(0), TreeView)
                                 Dim ok = CType(f.Controls.Find("cmdSave", True)(0), Button)
                                 Dim cabinet = tree.Nodes(0).Nodes(0)
                                 cabinet.Expand()
                                 Dim drawer = cabinet.Nodes(0)
                                 drawer.Expand()
                                 ' The four nodes are the tree root, the cabinet, the drawer and
                                 ' the 2021 folder, giving the expected False, False, True, True.
                                 For Each node In {tree.Nodes(0), cabinet, drawer, drawer.Nodes(0)}
                                     tree.SelectedNode = node
                                     enabled.Add(ok.Enabled)
                                 Next
                                 ok.PerformClick()
                             End Sub
            StartupModule.Main({Arg("single.txt")})
        End Using
        Assert.Equal({False, False, True, True}, enabled)
        Assert.Equal(Folder("2021")("folderid"), FileRow("single.txt")("folderid"))
    End Sub

    <Fact>
    Public Sub ASecondImportOfTheSameFolderAsksAndReplacesOnlyOnYes()
        repo = New Repository()
        Import({"My Cabinet", "My Drawer"}, {Arg("Photos")})
        Directory.CreateDirectory(Path.Combine(work, "Photos", "2022"))

        Dim kept = Import({"My Cabinet", "My Drawer"}, {Arg("Photos")}, "No")
        Assert.EndsWith(": This folder already contains a folder name 'Photos'" & vbCrLf & "Do you want to replace this folder?", kept.Seen.Single())
        ' Answering No keeps the 5 rows: the drawer's own row plus Photos, 2020, May and 2021.
        Assert.Equal(5, repo.Rows("select * from folderstructure").Count)

        Import({"My Cabinet", "My Drawer"}, {Arg("Photos")}, "Yes")
        ' After Yes, Folder("Photos") still finds a single row, so the old tree was replaced
        ' rather than added to; 2022 hangs from that row, and the count is 6.
        Assert.Equal(Folder("Photos")("folderfooter"), Folder("2022")("folderheader"))
        Assert.Equal(6, repo.Rows("select * from folderstructure").Count)
    End Sub

    <Fact>
    Public Sub GetMaxNoStartsAtOneAndFollowsTheHighestId()
        repo = New Repository()
        ' GetMaxNo runs against StartupModule.conn, which openDBConnection opens and the Finally
        ' closes.
        StartupModule.openDBConnection()
        Try
            ' The width counts the prefix, so the empty container table gives "FLE" plus twelve
            ' digits of 1, and width 8 gives CAB plus five digits.
            Assert.Equal("FLE000000000001", StartupModule.GetMaxNo("fileid", "container", "FLE", 15))
            Assert.Equal("FDR000000000002", StartupModule.GetMaxNo("folderid", "folderstructure", "FDR", 15))
            Assert.Equal("CAB00002", StartupModule.GetMaxNo("cabinetid", "cabinet", "CAB", 8))
        Finally
            StartupModule.conn.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Delete4mDBRemovesTheFolderAndEverythingBelowIt()
        repo = New Repository()
        Import({"My Cabinet", "My Drawer"}, {Arg("Photos")})
        StartupModule.openDBConnection()
        Try
            ' Delete4mDB takes the 2020 folder's footer, and May hangs from that footer; only
            ' Photos, 2021 and My Drawer remain.
            Call New frmAddins().Delete4mDB(CStr(Folder("2020")("folderfooter")))
        Finally
            StartupModule.conn.Close()
        End Try
        Dim names = repo.Rows("select foldername from folderstructure").Select(Function(r) CStr(r("foldername")))
        Assert.Equal({"2021", "My Drawer", "Photos"}, names.OrderBy(Function(n) n))
    End Sub
End Class
