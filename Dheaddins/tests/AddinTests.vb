Imports Extensibility
Imports OfficeStandIn

Public Class AddinTests
    Implements IDisposable

    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "doc" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The work folder that cmdSave_Click in frmAddins builds from GetTempPath, so the tests can
    ''' read the saved copies straight from it.
    ''' </summary>
    Private ReadOnly workFolder As String = Path.Combine(Path.GetTempPath(), "DHEwork")
    Private repo As Repository

    Public Sub New()
        Directory.CreateDirectory(work)
        ' Emptying the work folder first means a stored file such as "Report -
        ' FLE000000000001.doc" can only come from the current test.
        If Directory.Exists(workFolder) Then Directory.Delete(workFolder, True)
    End Sub

    ''' <summary>
    ''' The repository is disposed before the document folder is deleted. A test that never assigns
    ''' repo leaves it Nothing, and that step is skipped.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If repo IsNot Nothing Then repo.Dispose()
        Directory.Delete(work, True)
    End Sub

    Private Function Connected(host As String) As OfficeApplication
        Dim app = OfficeApplication.Create(host)
        Dim custom As Array = New Object() {}
        Dim addin As New Connect()
        addin.OnConnection(app, ext_ConnectMode.ext_cm_Startup, addin, custom)
        addin.OnStartupComplete(custom)
        Return app
    End Function

    Private Function FileBar(app As OfficeApplication) As String()
        Return app.CommandBars("File").Controls.Captions()
    End Function

    ''' <summary>The captions on the File bar that a new host of the same kind does not have.</summary>
    Private Function Added(app As OfficeApplication) As String()
        ' The host name's last word, for example "Word" from "Microsoft Word", opens a second,
        ' untouched host. Its File bar is the baseline for the comparison.
        Dim plain = OfficeApplication.Create(app.Name.Split(" "c).Last()).CommandBars("File").Controls.Captions()
        Return FileBar(app).Where(Function(c) Not plain.Contains(c)).ToArray()
    End Function

    ''' <summary>
    ''' Writes the content to a file in the per-test folder and returns its full path for the host
    ''' to open.
    ''' </summary>
    Private Function Document(name As String, content As String) As String
        File.WriteAllText(Path.Combine(work, name), content)
        Return Path.Combine(work, name)
    End Function

    ''' <summary>Runs the host example on a document; in the dialog, selects the node path and saves under the given name.</summary>
    Private Function SaveThroughHost(host As String, doc As String, nodePath As String(), fileName As String, ParamArray answers() As String) As ModalDialogs
        Using dialogs As New ModalDialogs(answers)
            dialogs.OnForm = Sub(f)
                                 ModalDialogs.SelectNode(f, nodePath)
                                 ' Passing Nothing for fileName keeps the name that frmAddins_Load
                                 ' derived from the open document.
                                 If fileName IsNot Nothing Then f.Controls.Find("txtFileName", True)(0).Text = fileName
                                 f.Controls.Find("txtFileDesc", True)(0).Text = "notes"
                                 ' Clicking Save runs cmdSave_Click, which leads through filecheck
                                 ' into savefile.
                                 CType(f.Controls.Find("cmdSave", True)(0), Button).PerformClick()
                                 ' A save that failed leaves the dialog open: the user closes it.
                                 If f.DialogResult = DialogResult.None Then CType(f.Controls.Find("cmdClose", True)(0), Button).PerformClick()
                             End Sub
            ' With doc Nothing the host starts with no open document, which is the case the
            ' powerpoint half of the message test relies on.
            OfficeHost.OfficeHost.Main(If(doc Is Nothing, {host}, {host, doc}))
            Return dialogs
        End Using
    End Function

    <Fact>
    Public Sub StartupPutsOneButtonRightAfterSaveAs()
        repo = New Repository(running:=False)
        Dim app = Connected("word")
        Dim bar = FileBar(app)
        Dim button = Added(app).Single()
        ' The new caption must sit at the index directly after "Save &As...", with nothing between
        ' them.
        Assert.Equal(Array.IndexOf(bar, "Save &As...") + 1, Array.IndexOf(bar, button))
        Dim custom As Array = New Object() {}
        Dim again As New Connect()
        ' A second add-in instance connecting to the same host must not add another button. The
        ' next line still expects exactly the one caption.
        again.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, again, custom)
        Assert.Equal({button}, Added(app))
    End Sub

    <Fact>
    Public Sub TheButtonNeedsOneHostKeyCarryingTheDescription()
        repo = New Repository(running:=False)
        For Each host In {"word", "PowerPoint"}
            ' Marking the word and PowerPoint keys "NA", as Uninstall in myinstaller does, still
            ' leaves the button, because the excel key is untouched.
            Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & host & "\Addins\Dheaddins.Connect", True).SetValue("Description", "NA")
        Next
        Assert.Single(Added(Connected("word")))
        Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\excel\Addins\Dheaddins.Connect", True).SetValue("Description", "NA")
        ' Once all three host keys read "NA", no button is added.
        Assert.Empty(Added(Connected("word")))
        Registry.CurrentUser.DeleteSubKeyTree("Software\Microsoft\Office\PowerPoint\Addins\Dheaddins.Connect")
        ' With PowerPoint's key gone and excel still "NA", a real description on the word key is
        ' enough to bring the button back.
        Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\word\Addins\Dheaddins.Connect", True).SetValue("Description", "dhe addins")
        Assert.Single(Added(Connected("word")))
    End Sub

    <Fact>
    Public Sub ShutdownAndDisconnectionRemoveTheButtonButHostShutdownLeavesItToShutdown()
        repo = New Repository(running:=False)
        Dim custom As Array = New Object() {}
        Dim app = OfficeApplication.Create("excel")
        Dim addin As New Connect()
        addin.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, addin, custom)
        ' Disconnecting because the host shuts down keeps the button. The next line checks it is
        ' still there, and OnBeginShutdown then removes it.
        addin.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        Assert.Single(Added(app))
        addin.OnBeginShutdown(custom)
        ' After shutdown the File bar must equal a brand-new host's bar in every caption, not just
        ' lack the add-in's caption.
        Assert.Equal(OfficeApplication.Create("excel").CommandBars("File").Controls.Captions(), FileBar(app))

        addin.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, addin, custom)
        ' A disconnect closed by the user removes the button at once, with no shutdown call.
        addin.OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, custom)
        Assert.Empty(Added(app))
    End Sub

    <Fact>
    Public Sub ClickWithoutTheMainApplicationOrWithoutADocumentOnlyShowsTheMessage()
        repo = New Repository(running:=False)
        Dim dialogs = SaveThroughHost("word", Document("Report.doc", "report"), {}, Nothing)
        ' The message is checked by its start and end only, so the text between them, which names
        ' the host, is left free.
        Assert.StartsWith(Dheaddins.Module1.DHETitle & ": You cannot save file to ", dialogs.Seen.Single())
        Assert.EndsWith(" while " & Dheaddins.Module1.DHETitle & " is not running", dialogs.Seen.Single())
        repo.Dispose()
        repo = New Repository()
        dialogs = SaveThroughHost("powerpoint", Nothing, {}, Nothing)
        Assert.EndsWith(" did not find any open file to save", dialogs.Seen.Single())
    End Sub

    <Fact>
    Public Sub SavesTheDocumentIntoADrawerWithItsRowAndTheRegistryName()
        repo = New Repository()
        ' The node path picks a cabinet and then a drawer. AfterSelect enables saving only for
        ' tags starting "DRW" or "FFI".
        Dim dialogs = SaveThroughHost("word", Document("Report.doc", "report body"), {"My Cabinet", "My Drawer"}, Nothing)
        Assert.Empty(dialogs.Seen)
        Dim row = repo.Rows("select * from container").Single()
        ' savefile stores the copy as "<name> - <fileid><ext>". The first fileid from GetMaxNo
        ' with prefix "FLE" and width 15 is "FLE" plus twelve digits ending in 1.
        Dim saved = Path.Combine(workFolder, "Report - FLE000000000001.doc")
        Assert.Equal("report body", File.ReadAllText(saved))
        Assert.Equal("FLE000000000001", row("fileid"))
        ' filecheck looks the drawer's tag up as a folderfooter, so this folderid comes from the
        ' seeded folderstructure row for the drawer.
        Assert.Equal("FDR000000000001", row("folderid"))
        Assert.Equal("Report.doc", row("filename"))
        Assert.Equal("notes", row("filedesc"))
        Assert.Equal(0S, CShort(row("filedeleteflg")))
        Assert.Equal(New FileInfo(saved).Length, CLng(row("filesize")))
        ' The stored format is "dd-MMM-yyyy HH:mm", so the first 11 characters (2+1+3+1+4) are the
        ' date alone.
        Assert.Equal(Format(Now, "dd-MMM-yyyy"), CStr(row("filedatecreated")).Substring(0, 11))
        Assert.Equal("FLE000000000001/Report - FLE000000000001.doc", Registry.CurrentUser.OpenSubKey("Software\EDA").GetValue("Filename"))
    End Sub

    <Fact>
    Public Sub ExcelFileWithoutExtensionIsSavedAsXlsIntoAFolderAndReplacedOnlyOnYes()
        repo = New Repository()
        ' The header is the drawer's id, so the folder lists under the drawer when expanded. Its
        ' footer "FFI…2" becomes the node tag, which enables saving, and its folderid is what the
        ' container row records.
        repo.Execute("insert into folderstructure (folderid, folderheader, foldername, folderfooter, folderdeleteflg) values (@id, @header, @name, @footer, 0)",
                     "FDR000000000002", "DRW000000000001", "Budgets", "FFI000000000002")
        ' A document with no extension sets bolcheckextention, so the Excel branch appends ".xls".
        Dim book = Document("Budget", "numbers")
        SaveThroughHost("excel", book, {"My Cabinet", "My Drawer", "Budgets"}, Nothing)
        Dim first = repo.Rows("select * from container").Single()
        Assert.Equal("Budget.xls", first("filename"))
        Assert.Equal("FDR000000000002", first("folderid"))
        Assert.True(File.Exists(Path.Combine(workFolder, "Budget - FLE000000000001.xls")))

        ' Answering "No" to the replace prompt must leave the first row as it was.
        Dim kept = SaveThroughHost("excel", book, {"My Cabinet", "My Drawer", "Budgets"}, Nothing, "No")
        Assert.Contains("already contains a file name 'Budget.xls'", kept.Seen.Single())
        Assert.Equal("FLE000000000001", repo.Rows("select * from container").Single()("fileid"))

        ' Answering "Yes" inserts FLE…2 first and then deletes FLE…1, leaving one row.
        SaveThroughHost("excel", book, {"My Cabinet", "My Drawer", "Budgets"}, Nothing, "Yes")
        Assert.Equal("FLE000000000002", repo.Rows("select * from container").Single()("fileid"))
    End Sub

    <Fact>
    Public Sub ADocumentWithAnExtensionSavedAfterOneWithoutKeepsItsExtension()
        repo = New Repository()
        ' The extensionless document goes first to show that bolcheckextention is reset on each
        ' dialog load, so the ".docx" document after it keeps its own extension.
        SaveThroughHost("word", Document("Memo", "memo"), {"My Cabinet", "My Drawer"}, Nothing)
        SaveThroughHost("word", Document("Report.docx", "report"), {"My Cabinet", "My Drawer"}, Nothing)
        Assert.Equal({"Memo.doc", "Report.docx"}, repo.Rows("select filename from container order by fileid").Select(Function(r) CStr(r("filename"))))
        Assert.Equal("report", File.ReadAllText(Path.Combine(workFolder, "Report - FLE000000000002.docx")))
    End Sub

    <Fact>
    Public Sub ASaveThatFailsShowsItsErrorAndLeavesNoRow()
        repo = New Repository()
        ' A 240-character name makes the save fail. The dialog then stays open, and the helper
        ' closes it.
        Dim dialogs = SaveThroughHost("word", Document("Report.doc", "report"), {"My Cabinet", "My Drawer"}, New String("x"c, 240))
        ' The message box caption is checked as the text before the first colon.
        Assert.Equal(Dheaddins.Module1.DHETitle, dialogs.Seen.Single().Split(":"c)(0))
        Assert.Empty(repo.Rows("select * from container"))
    End Sub

    <Fact>
    Public Sub OpeningAMissingDatabaseRetriesOnceAndShowsTheError()
        repo = New Repository(running:=False)
        ' Deleting the database file makes openDBConnection fail. The error it shows must name the
        ' file.
        File.Delete(Path.Combine(repo.Apppath, "db", "docsdb.fdb"))
        Using dialogs As New ModalDialogs()
            Dheaddins.Module1.openDBConnection()
            Assert.Contains("docsdb.fdb", dialogs.Seen.Single())
        End Using
    End Sub

    <Fact>
    Public Sub GetMaxNoNumbersFromTheHighestId()
        repo = New Repository()
        repo.Execute("insert into container (fileid) values (@id)", "FLE000000000041")
        Dheaddins.Module1.openDBConnection()
        Try
            ' The highest fileid, 41, gives 42, kept at 15 characters.
            Assert.Equal("FLE000000000042", Dheaddins.Module1.GetMaxNo("fileid", "container", "FLE", 15))
            ' No container row has a folderid with the "FFI" prefix, so numbering starts at 1.
            Assert.Equal("FFI000000000001", Dheaddins.Module1.GetMaxNo("folderid", "container", "FFI", 15))
            ' Width 8 leaves five digits after "CAB". The seeded cabinet ids make 2 the next
            ' number.
            Assert.Equal("CAB00002", Dheaddins.Module1.GetMaxNo("cabinetid", "cabinet", "CAB", 8))
        Finally
            ' conn is shared module state opened above. Closing it in Finally keeps it from
            ' staying open past a failed assertion.
            Dheaddins.Module1.conn.Close()
        End Try
    End Sub
End Class
