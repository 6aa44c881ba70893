Imports UninstallDHE

''' <summary>
''' Checks the installer in myinstaller's assembly by running it through InstallUtil.Run and then
''' inspecting the dialog texts gathered in ModalDialogs.Seen, the Office add-in keys under the
''' current user, and cached files. One test points WIN32_STUB_MOUNTS at a temporary file that holds
''' a one-line mount table, so that the drive check sees a vfat root. xUnit builds a new instance
''' for each test and disposes it afterwards, so Dispose clears the variable, the file and every key
''' the tests create before the next test runs.
''' </summary>
Public Class InstallerTests
    Implements IDisposable

    Private Const AddinKey As String = "Software\Microsoft\Office\{0}\Addins\Dheaddins.Connect"
    Private ReadOnly hosts() As String = {"word", "excel", "PowerPoint"}
    Private ReadOnly mounts As String = IO.Path.GetTempFileName()

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("WIN32_STUB_MOUNTS", Nothing)
        IO.File.Delete(mounts)
        ' Passing False makes a missing key a no-op, so Dispose also works after tests that
        ' created none.
        Registry.CurrentUser.DeleteSubKeyTree("Software\IXTETOR", False)
        For Each h In hosts
            Registry.CurrentUser.DeleteSubKeyTree(String.Format(AddinKey, h), False)
        Next
    End Sub

    Private Sub SetUpAddinKeys()
        For Each h In hosts
            Using k = Registry.CurrentUser.CreateSubKey(String.Format(AddinKey, h))
                k.SetValue("Description", "dhe addins")
                k.SetValue("LoadBehavior", 3)
            End Using
        Next
        Registry.CurrentUser.CreateSubKey("Software\IXTETOR").SetValue("Apppath", "/opt/dhe")
    End Sub

    Private Function RootFileSystem() As String
        ' Each line is split on spaces: field 1 is the mount point and field 2 the file system
        ' type. Last picks the final "/" entry, and that type is the expected result for
        ' FileSystemName("/").
        Return IO.File.ReadAllLines("/proc/mounts").Select(Function(l) l.Split(" "c)).Last(Function(p) p(1) = "/")(2)
    End Function

    <Fact>
    Public Sub InstallWarnsOnceBeforeAndAfterWhenAFat32DriveIsMounted()
        IO.File.WriteAllText(mounts, "/dev/sdb1 / vfat rw 0 0" & vbLf)
        Environment.SetEnvironmentVariable("WIN32_STUB_MOUNTS", mounts)
        Using dialogs As New ModalDialogs()
            InstallUtil.Run(GetType(myinstaller).Assembly, False)
            ' DHETitle is a private instance field read through reflection, because the warning
            ' text starts with its value.
            Dim title = GetType(myinstaller).GetField("DHETitle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(New myinstaller())
            Dim warnings = dialogs.Seen.Where(Function(s) s.StartsWith(title & ": One or more drives")).Count()
            ' Exactly two warnings are required, so a missing or repeated warning fails the test.
            Assert.Equal(2, warnings)
            Assert.Contains(dialogs.Seen, Function(s) s.EndsWith(": Setup start"))
            Assert.DoesNotContain(dialogs.Seen, Function(s) s.EndsWith(": NTFS"))
        End Using
    End Sub

    <Fact>
    Public Sub InstallWithoutFat32ShowsNoWarningAndNoOtherFileSystemAsNtfs()
        Using dialogs As New ModalDialogs()
            InstallUtil.Run(GetType(myinstaller).Assembly, False)
            Assert.DoesNotContain(dialogs.Seen, Function(s) s.Contains("FAT32") OrElse s.EndsWith(": NTFS"))
        End Using
    End Sub

    <Fact>
    Public Sub FileSystemNameReadsTheMountTableAndIsEmptyForAMissingRoot()
        Dim installer As New myinstaller()
        Assert.Equal(RootFileSystem(), installer.FileSystemName("/"))
        Assert.Equal("", installer.FileSystemName("/no/such/root"))
    End Sub

    <Fact>
    Public Sub UninstallResetsTheAddinValuesAndRemovesTheProductKey()
        SetUpAddinKeys()
        InstallUtil.Run(GetType(myinstaller).Assembly, True)
        For Each h In hosts
            Using k = Registry.CurrentUser.OpenSubKey(String.Format(AddinKey, h))
                Assert.Equal("NA", k.GetValue("Description"))
                ' The key was created with the integer 3, but the string "3" is expected, so the
                ' value must be rewritten as a string.
                Assert.Equal("3", k.GetValue("LoadBehavior"))
            End Using
        Next
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\IXTETOR"))
    End Sub

    <Fact>
    Public Sub UninstallWithoutSomeAddinKeysStillCleansUpAndAgainFindsNothingToReport()
        ' Only the excel key exists, and it has no LoadBehavior, so the other hosts' keys are
        ' missing.
        Registry.CurrentUser.CreateSubKey(String.Format(AddinKey, "excel")).SetValue("Description", "dhe addins")
        Registry.CurrentUser.CreateSubKey("Software\IXTETOR").SetValue("Apppath", "/opt/dhe")
        Dim appData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        ' Backslashes become forward slashes so the paths resolve under a Unix file system.
        Dim cached = {"Microsoft\Templates\Normal.dot", "Microsoft\Office\Word.pip"}.Select(Function(f) IO.Path.Combine(appData, f.Replace("\", "/"))).ToArray()
        For Each f In cached
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(f))
            IO.File.WriteAllText(f, "cache")
        Next
        Using dialogs As New ModalDialogs()
            InstallUtil.Run(GetType(myinstaller).Assembly, True)
            ' The second run starts with the keys and files already removed, and Seen must still
            ' be empty after both runs.
            InstallUtil.Run(GetType(myinstaller).Assembly, True)
            Assert.Empty(dialogs.Seen)
        End Using
        Assert.Equal("NA", Registry.CurrentUser.OpenSubKey(String.Format(AddinKey, "excel")).GetValue("Description"))
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\IXTETOR"))
        Assert.All(cached, Sub(f) Assert.False(IO.File.Exists(f)))
    End Sub
End Class
