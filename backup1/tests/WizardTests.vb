Imports backup1

Public Class WizardTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder, named with a
    ''' GUID in N form (32 hex digits, no dashes); Dispose deletes it with everything under it.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "bak" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Its Apppath becomes the program's DBPath in UseRepository, and the tests read and change the
    ''' database through it with Rows and Execute.
    ''' </summary>
    Private ReadOnly repo As New Repository() With {.Database = "DV Docs"}

    Public Sub New()
        ' The tasks subfolder is deliberately not created here, so a missing tasks folder shows
        ' that no task was ever written.
        Directory.CreateDirectory(work)
        ' Scheduled tasks land as files under work\tasks, where the schedule tests read the .job
        ' file back; this is a process-wide setting, so each new instance repoints it.
        Environment.SetEnvironmentVariable("TASK_SCHEDULER_DIR", Path.Combine(work, "tasks"))
        UseRepository()
    End Sub

    ''' <summary>Points the program at this test's repository. Apart from New, since Mono runs a module's
    ''' initializer (which reads the registry) when it compiles a method that uses the module.</summary>
    Private Sub UseRepository()
        ' ModBackup's fields are shared across the whole process, so repointing them on every
        ' construction keeps one test's database from leaking into the next.
        ModBackup.DBPath = repo.Apppath
        ' A /SCH run sets this flag; clearing it here keeps each new test interactive.
        ModBackup.flagSchedule = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only UseMounts sets this variable, so clearing it keeps a CD test's mount table from
        ' reaching the next test.
        Environment.SetEnvironmentVariable("WIN32_STUB_MOUNTS", Nothing)
        repo.Dispose()
        ' The repository is disposed first, because Directory.Delete with True removes subfolders
        ' such as Nightly and tasks, and it throws if a file under them is still open.
        Directory.Delete(work, True)
    End Sub

    ''' <summary>Runs the program with args; drive gets the wizard once it shows, and the wizard is
    ''' closed after it. The account dialog is answered with backupuser / secret.</summary>
    Private Function RunWizard(args As String(), drive As Action(Of frmbackupWoz), ParamArray answers() As String) As ModalDialogs
        ' Seen, which callers read after Using has ended, holds each caught message as "caption:
        ' text", the form that Texts and the safety-copy test split.
        Using dialogs As New ModalDialogs(answers)
            ' OnForm receives each form the program shows; the account dialog is filled in and
            ' accepted, so the schedule test's task file reads Account=backupuser.
            dialogs.OnForm = Sub(f)
                                 If TypeOf f Is frmgetuser Then
                                     f.Controls("txtUser").Text = "backupuser"
                                     f.Controls("txtPassword").Text = "secret"
                                     CType(f.Controls("cmdOK"), Button).PerformClick()
                                 ElseIf TypeOf f Is frmbackupWoz Then
                                     drive(CType(f, frmbackupWoz))
                                     ' Closing the wizard once drive returns lets ModBackup.main
                                     ' finish, so this call does not hang.
                                     f.Close()
                                 End If
                             End Sub
            ' main returns only after the wizard has closed, so every callback has already run
            ' before dialogs is returned.
            ModBackup.main(args)
            Return dialogs
        End Using
    End Function

    ''' <summary>Clicks Next and lets a job that it starts run to its end.</summary>
    Private Sub NextAndWait(w As frmbackupWoz)
        ' Next may start the backup or restore on thbackup; when it starts none, the field is
        ' Nothing or the thread is already dead, and the loop is skipped.
        w.cmdNext.PerformClick()
        Do While w.thbackup IsNot Nothing AndAlso w.thbackup.IsAlive
            ' Pumping messages every 20 ms lets the worker's updates, which run on the form's
            ' thread, be processed while the test waits.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        ' One last pass handles updates posted just before the thread ended, such as the
        ' completion text read straight after.
        Application.DoEvents()
    End Sub

    ''' <summary>From the first tab to the schedule tab, with a local location.</summary>
    Private Sub ToScheduleTab(w As frmbackupWoz, name As String)
        ' Leaves the choice tab with the default choice, moving from tab 0 to tab 1.
        w.cmdNext.PerformClick()
        w.txtFilename.Text = name
        w.txtLocation.Text = work
        ' With a name and an existing location the checks pass, and the wizard moves to tab 2, the
        ' schedule tab.
        w.cmdNext.PerformClick()
    End Sub

    Private Function Texts(dialogs As ModalDialogs) As String()
        ' For example, "Title: Please enter a backup name." becomes "Please enter a backup name.";
        ' with no ": " present, IndexOf returns -1 and only the first character is dropped.
        Return dialogs.Seen.Select(Function(s) s.Substring(s.IndexOf(": ") + 2)).ToArray()
    End Function

    Private Sub UseMounts(ParamArray lines() As String)
        ' Each line follows the /proc/mounts layout: device, mount point, file system type,
        ' options and two numbers; the file is written before the variable points at it.
        File.WriteAllLines(Path.Combine(work, "mounts"), lines)
        Environment.SetEnvironmentVariable("WIN32_STUB_MOUNTS", Path.Combine(work, "mounts"))
    End Sub

    Private Function Cabinets() As String()
        ' Ordering by cabinetid keeps the result order fixed, and the restore tests expect exactly
        ' {"My Cabinet"}, so the rename to "Changed" must have been undone.
        Return repo.Rows("select cabinetname from cabinet order by cabinetid").Select(Function(r) CStr(r("cabinetname"))).ToArray()
    End Function

    <Fact>
    Public Sub StartsOnTheChoiceWithDescriptionAndPicture()
        Dim shown As New List(Of String)
        Dim picture As Drawing.Image = Nothing
        RunWizard({}, Sub(w)
                          ' The description is read before and after optRestore is checked,
                          ' showing that the text changes as soon as the option does; StartsWith
                          ' is used because the backup text runs on past that prefix.
                          shown.Add(w.lbldescription.Text)
                          picture = w.picmainstat.Image
                          w.optRestore.Checked = True
                          shown.Add(w.lbldescription.Text)
                      End Sub)
        Assert.StartsWith("Backup data to local or network location", shown(0))
        Assert.Equal("Restore documents repository from a previous backup", shown(1))
        Assert.NotNull(picture)
    End Sub

    <Fact>
    Public Sub BacksUpLocallyAndRestoresTheBackedUpRows()
        Dim message As String = Nothing
        ' The backup's worker thread must leave the form's controls to their own thread.
        Control.CheckForIllegalCrossThreadCalls = True
        ' CheckForIllegalCrossThreadCalls is a process-wide static, so Finally turns it off again
        ' even when the run throws.
        Try
            RunWizard({}, Sub(w)
                              ToScheduleTab(w, "Nightly")
                              w.optbackupnow.Checked = True
                              NextAndWait(w)
                              message = w.lblmessage.Text
                          End Sub)
        Finally
            Control.CheckForIllegalCrossThreadCalls = False
        End Try
        Assert.Equal("Backup completed successfully", message)
        ' The backup goes into a folder named after the backup under the location, here
        ' work\Nightly, holding Nightly.gbk and DVbakconf.dvf.
        Dim conf = File.ReadAllLines(Path.Combine(work, "Nightly", "DVbakconf.dvf"))
        ' The first config line is the number of parts, 1 for a local backup, and the second is
        ' the first part's file name; the third line is not checked.
        Assert.Equal({"1", "Nightly.gbk"}, conf.Take(2))
        Assert.Equal("1073741824", conf(3))
        ' The fifth line must equal the .gbk size in bytes, the figure restoreCheck compares with
        ' free space.
        Assert.Equal(New FileInfo(Path.Combine(work, "Nightly", "Nightly.gbk")).Length, CLng(conf(4)))
        ' The folder is stored as RestoreLocation, joined with a backslash rather than
        ' Path.Combine, so the expected value is built the same way.
        Assert.Equal(work & "\Nightly", Registry.CurrentUser.OpenSubKey("Software\IXTETOR").GetValue("RestoreLocation"))

        ' Renaming every cabinet after the backup gives the restore a change to undo.
        repo.Execute("update cabinet set cabinetname = @name", "Changed")
        Dim shownName As String = Nothing
        ' Pointing RestoreLocation at the folder just written lets the restore tab show
        ' Nightly.gbk after one Next, with no path typed.
        ModBackup.RestoreLocation = work & "\Nightly"
        RunWizard({}, Sub(w)
                          w.optRestore.Checked = True
                          w.cmdNext.PerformClick()
                          ' The label is read before the job runs; its text begins with five
                          ' spaces, as the assertion spells out.
                          shownName = w.lblfilename1.Text
                          NextAndWait(w)
                          message = w.lblmessage.Text
                      End Sub)
        Assert.Equal("     File Name:  Nightly.gbk", shownName)
        Assert.Equal("Restore completed successfully", message)
        Assert.Equal({"My Cabinet"}, Cabinets())
        ' After a successful restore the Restorepoint.111 safety copy in the database folder must
        ' be gone.
        Assert.False(File.Exists(Path.Combine(repo.Apppath, "DV Docs", "Restorepoint.111")))
    End Sub

    <Fact>
    Public Sub CheckDataRefusesAnEmptyNameAnEmptyLocationAndAnExistingName()
        ' This folder exists before the checks, so the third attempt names a backup that is
        ' already taken.
        Directory.CreateDirectory(Path.Combine(work, "Taken"))
        Dim tabs As New List(Of Integer)
        Dim dialogs = RunWizard({}, Sub(w)
                                        w.cmdNext.PerformClick()
                                        ' Each pair is {name, location}: an empty name, an empty
                                        ' location, then a name whose folder already exists under
                                        ' work.
                                        For Each attempt In {({"", work}), ({"Fresh", ""}), ({"Taken", work})}
                                            w.txtFilename.Text = attempt(0)
                                            w.txtLocation.Text = attempt(1)
                                            w.cmdNext.PerformClick()
                                            tabs.Add(w.TBbackup.SelectedIndex)
                                        Next
                                    End Sub)
        ' Each refused Next leaves the wizard on tab 1 and raises exactly one message, in the
        ' order of the attempts.
        Assert.Equal({1, 1, 1}, tabs)
        Assert.Equal({"Please enter a backup name.", "Please select a backup location.",
                      "Backup name provided already exists. Please select a different backup name or select different location for backup."}, Texts(dialogs))
    End Sub

    <Fact>
    Public Sub SchedulesWeeklyOnTheTickedDaysAndDailyAsTasksThatRunTheProgramWithSch()
        ' The task file is named from the program title plus " Backup.job" under the tasks folder,
        ' and the second run below overwrites the same file.
        Dim task = Path.Combine(work, "tasks", ModBackup.Title & " Backup.job")
        Dim dialogs = RunWizard({}, Sub(w)
                                        ToScheduleTab(w, "Weekly")
                                        w.optSchedule.Checked = True
                                        ' In these tests index 0 of cmbschedule gives
                                        ' Trigger=Daily, 1 gives Weekly and 2 asks for a day in
                                        ' the month.
                                        w.cmbschedule.SelectedIndex = 1
                                        ' Only the time of day is checked: 23:15 comes out as
                                        ' Time=23:15.
                                        w.dtstarttime.Value = New DateTime(2026, 1, 1, 23, 15, 0)
                                        ' This Next is refused because no day is ticked yet;
                                        ' ticking Monday and Sunday lets the second Next save the
                                        ' schedule.
                                        w.cmdNext.PerformClick()
                                        w.chkmonday.Checked = True
                                        w.chksunday.Checked = True
                                        w.cmdNext.PerformClick()
                                    End Sub)
        Assert.Equal({"Please select a day of week to schedule backup"}, Texts(dialogs))
        Dim lines = File.ReadAllLines(task)
        ' Sunday comes before Monday although Monday was ticked first; the Program line is checked
        ' separately because its path depends on the test runner.
        Assert.Equal({"Name=" & ModBackup.Title & " Backup", "Arguments=/SCH", "Account=backupuser", "Trigger=Weekly", "Time=23:15", "Days=Sunday, Monday"},
                     lines.Where(Function(l) Not l.StartsWith("Program=")))
        Assert.Contains("Program=" & Application.ExecutablePath, lines)
        ' The four comma-separated fields start with the backup name (here "Weekly", not the
        ' trigger) and the location; the last two are written as "False" and "-1".
        Assert.Equal("Weekly," & work & ",False,-1", Registry.CurrentUser.OpenSubKey("Software\IXTETOR").GetValue("SchSetting"))

        RunWizard({}, Sub(w)
                          ToScheduleTab(w, "Daily")
                          w.optSchedule.Checked = True
                          w.cmbschedule.SelectedIndex = 0
                          w.cmdNext.PerformClick()
                      End Sub)
        Assert.Contains("Trigger=Daily", File.ReadAllLines(task))
        ' The second run overwrites SchSetting, so its first field is now the new backup name,
        ' Daily.
        Assert.StartsWith("Daily,", CStr(Registry.CurrentUser.OpenSubKey("Software\IXTETOR").GetValue("SchSetting")))
    End Sub

    <Fact>
    Public Sub AMonthlyScheduleNeedsADay()
        Dim dialogs = RunWizard({}, Sub(w)
                                        ToScheduleTab(w, "Monthly")
                                        w.optSchedule.Checked = True
                                        w.cmbschedule.SelectedIndex = 2
                                        w.cmdNext.PerformClick()
                                    End Sub)
        Assert.Equal({"Please select a day in month to schedule backup"}, Texts(dialogs))
        ' A refused monthly schedule never creates the tasks folder, so nothing reached the
        ' scheduler.
        Assert.False(Directory.Exists(Path.Combine(work, "tasks")))
    End Sub

    <Fact>
    Public Sub AScheduledRunBacksUpWithoutInput()
        ' The seeded setting stands in for the wizard's input: its first two fields give the
        ' backup name and location, so the run writes work\Scheduled\Scheduled.gbk.
        Registry.CurrentUser.OpenSubKey("Software\IXTETOR", True).SetValue("SchSetting", "Scheduled," & work & ",False,0")
        Dim message As String = Nothing
        ' With /SCH the callback only clicks Next and waits; an empty Seen afterwards shows the
        ' run raised no prompt or message.
        Dim dialogs = RunWizard({"/SCH"}, Sub(w)
                                              NextAndWait(w)
                                              message = w.lblmessage.Text
                                          End Sub)
        ' This is cleared before any assertion can fail, so the flag set by /SCH never outlives
        ' the test.
        ModBackup.flagSchedule = False
        Assert.Empty(dialogs.Seen)
        Assert.Equal("Backup completed successfully", message)
        Assert.True(File.Exists(Path.Combine(work, "Scheduled", "Scheduled.gbk")))
    End Sub

    <Fact>
    Public Sub CloseStartsTheMainApplicationAgainAndClosingRemovesBackupLeftovers()
        Registry.CurrentUser.OpenSubKey("Software\IXTETOR", True).SetValue("MainAPP", "1")
        ' Only old.gbk and old.DHE must be removed; keep.dhe differs from old.DHE only in letter
        ' case and must survive.
        Dim leftovers = {"old.gbk", "old.DHE", "keep.dhe"}.Select(Function(n) Path.Combine(Application.StartupPath, n)).ToArray()
        For Each f In leftovers
            File.WriteAllText(f, "")
        Next
        ' The program's folder here is the test runner's: it gets the dhe.exe that the build puts beside backup1.exe.
        Dim dhe = Path.Combine(Application.StartupPath, "dhe.exe")
        ' ln -sf puts a symbolic link to the built dhe.exe in the program's folder, replacing any
        ' old one, and WaitForExit makes sure it exists before the wizard closes.
        Process.Start("ln", String.Format("-sf ""{0}"" ""{1}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dhe.exe"), dhe)).WaitForExit()
        ' The ids of DHE processes already running are noted, so only a process started by the
        ' close counts.
        Dim before = Process.GetProcessesByName("DHE").Select(Function(p) p.Id).ToList()
        RunWizard({}, Sub(w) w.CmdCancel.PerformClick())
        Assert.Equal("0", CStr(Registry.CurrentUser.OpenSubKey("Software\IXTETOR").GetValue("MainAPP")))
        Assert.Equal({False, False, True}, leftovers.Select(Function(f) File.Exists(f)))
        File.Delete(leftovers(2))
        Dim started As Process = Nothing
        ' Polls up to 100 times at 100 ms, about ten seconds, for a DHE process that was not
        ' running before.
        For i = 1 To 100
            started = Process.GetProcessesByName("DHE").FirstOrDefault(Function(p) Not before.Contains(p.Id))
            If started IsNot Nothing Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' The link is removed before the assertion, so a failure does not leave it behind.
        File.Delete(dhe)
        Assert.NotNull(started)
        started.Kill()
    End Sub

    <Fact>
    Public Sub CdBackupWithoutACdDriveSaysNoDevice()
        ' A mount table with only an ext4 root has no CD drive, so choosing CD/DVD stops at the
        ' no-device message.
        UseMounts("/dev/sda1 / ext4 rw 0 0")
        Dim dialogs = RunWizard({}, Sub(w)
                                        w.cmdNext.PerformClick()
                                        w.OptCDDVD.Checked = True
                                        w.cmdNext.PerformClick()
                                    End Sub)
        Assert.Equal({"No device detected.  Backup cannot proceed."}, Texts(dialogs))
    End Sub

    <Fact>
    Public Sub CdBackupPreparesItsPartsAndStopsAtTheRefusedAuthorization()
        ' An iso9660 mount on /dev/sr0 is listed as a CD/DVD writer, appearing as "/ [CD/DVD
        ' writer /]".
        UseMounts("/dev/sr0 / iso9660 ro 0 0")
        Dim devices As String() = Nothing
        Dim message As String = Nothing
        Dim parts As String() = Nothing
        Dim name As String = Nothing
        ' The temp folders that exist now are listed, so that the one the CD job prepares can be
        ' picked out afterwards.
        Dim before = Directory.GetDirectories(Path.GetTempPath())
        RunWizard({}, Sub(w)
                          w.cmdNext.PerformClick()
                          name = w.txtFilename.Text
                          devices = w.CmbDevicelist.Items.Cast(Of String)().ToArray()
                          w.OptCDDVD.Checked = True
                          w.cmdsplitCD.SelectedIndex = 0
                          NextAndWait(w)
                          ' Twenty more rounds of 20 ms, about 400 ms, let updates posted after
                          ' the thread ended reach lblmessage.
                          For i = 1 To 20
                              Application.DoEvents()
                              Threading.Thread.Sleep(20)
                          Next
                          message = w.lblmessage.Text
                          parts = w.fback.BackupFiles.Select(Function(f) f.BackupFile).ToArray()
                      End Sub)
        Assert.Equal({"/ [CD/DVD writer /]"}, devices)
        Assert.Equal("Hardware Error :  100", message)
        ' The part list is cleared once the backup has run, so that a later backup starts afresh.
        Assert.Empty(parts)
        ' The prepared folder is the only new temp folder holding DVbakconf.dvf; it is deleted at
        ' the end because the run leaves it in place.
        Dim prepared = Directory.GetDirectories(Path.GetTempPath()).Except(before).Single(Function(d) File.Exists(Path.Combine(d, "DVbakconf.dvf")))
        Assert.True(File.Exists(Path.Combine(prepared, name & ".gbk")))
        Directory.Delete(prepared, True)
    End Sub

    <Fact>
    Public Sub DirSizeCountsOnlyTheFilesDirectlyInTheFolder()
        ' 100 bytes sit directly in work and 50 in a subfolder; a result of 100 shows the
        ' subfolder is skipped.
        File.WriteAllBytes(Path.Combine(work, "a"), New Byte(99) {})
        Directory.CreateDirectory(Path.Combine(work, "sub"))
        File.WriteAllBytes(Path.Combine(work, "sub", "b"), New Byte(49) {})
        ' The form is built without being shown, and Using disposes it, which is enough to call
        ' its size helpers.
        Using w As New frmbackupWoz()
            Assert.Equal(100L, w.dirSize(work))
        End Using
    End Sub

    <Fact>
    Public Sub SpaceChecksCompareTheDriveWithTheDatabaseAndTheBackupSize()
        Dim point = Path.Combine(work, "Point")
        Directory.CreateDirectory(point)
        Using w As New frmbackupWoz()
            w.txtLocation.Text = work
            ' The drive holding work has room for the database.
            Assert.True(w.chkDriveSpace(True))
            w.txtrestorepath.Text = point
            File.WriteAllLines(Path.Combine(point, "DVbakconf.dvf"), {"1", "x.gbk", "", "1073741824", "1000"})
            ' A backup of 1000 bytes fits on the drive, so restoreCheck returns 0.
            Assert.Equal(0S, w.restoreCheck(True))
            File.WriteAllLines(Path.Combine(point, "DVbakconf.dvf"), {"1", "x.gbk", "", "1073741824", "999999999999999999"})
            ' 999999999999999999 bytes is far more than the drive holds, so the same check returns
            ' 1.
            Assert.Equal(1S, w.restoreCheck(True))
        End Using
    End Sub

    <Fact>
    Public Sub RestoreNamesTheLaterPartsAfterTheFirstAndPutsTheSafetyCopyBackOnFailure()
        Dim point = Path.Combine(work, "Parts")
        Directory.CreateDirectory(point)
        ' A count of 3 with first part Set.gbk makes the restore expect Set.gbk, Set1.gbk and
        ' Set2.gbk, each joined to the restore path with a backslash.
        File.WriteAllLines(Path.Combine(point, "DVbakconf.dvf"), {"3", "Set.gbk", "", "1073741824", "1000"})
        Dim parts As String() = Nothing
        Dim dialogs = RunWizard({}, Sub(w)
                                        w.optRestore.Checked = True
                                        w.cmdNext.PerformClick()
                                        w.txtrestorepath.Text = point
                                        NextAndWait(w)
                                        ' Unlike the backup's list, the restore's part list is
                                        ' read back here after the job.
                                        parts = w.fRestore.BackupFiles.Select(Function(f) f.BackupFile).ToArray()
                                    End Sub)
        Assert.Equal({"Set.gbk", "Set1.gbk", "Set2.gbk"}.Select(Function(n) point & "\" & n), parts)
        ' The parts do not exist, so the restore fails with one message; the safety copy is put
        ' back and removed, and the cabinets keep their name.
        Assert.Single(dialogs.Seen)
        Assert.False(File.Exists(Path.Combine(repo.Apppath, "DV Docs", "Restorepoint.111")))
        Assert.Equal({"My Cabinet"}, Cabinets())
    End Sub

    <Fact>
    Public Sub ARestoredDatabaseThatFailsItsTestQueryIsReplacedByTheSafetyCopy()
        ' With cabinet dropped, the backup made next restores a database that fails the test query
        ' on that table.
        repo.Execute("drop table cabinet")
        RunWizard({}, Sub(w)
                          ToScheduleTab(w, "Broken")
                          w.optbackupnow.Checked = True
                          NextAndWait(w)
                      End Sub)
        ' This row exists only in the live database, so finding it after the failed restore shows
        ' the safety copy was put back.
        repo.Execute("insert into drawer (drawerid, drawername) values (@id, @name)", "DRW000000000002", "Kept")
        Dim message As String = Nothing
        Dim dialogs = RunWizard({}, Sub(w)
                                        w.optRestore.Checked = True
                                        w.cmdNext.PerformClick()
                                        w.txtrestorepath.Text = Path.Combine(work, "Broken")
                                        NextAndWait(w)
                                        message = w.lblmessage.Text
                                    End Sub)
        ' The single message's caption, the part before the first colon, is CreatesafePoint.
        Assert.Equal("CreatesafePoint", dialogs.Seen.Single().Split(":"c)(0))
        Assert.Equal("Restore failed due to errors ", message)
        Assert.Contains("Kept", repo.Rows("select drawername from drawer").Select(Function(r) CStr(r("drawername"))))
        Assert.False(File.Exists(Path.Combine(repo.Apppath, "DV Docs", "Restorepoint.111")))
    End Sub
End Class
