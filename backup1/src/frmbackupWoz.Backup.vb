' Backs up the Firebird database into split .gbk part files, either into a folder under a local
' path or onto CD/DVD media through the MagicCD object, and writes a small DVbakconf.dvf text file
' describing the parts. CheckData validates the wizard's inputs first; BackupNow then starts
' BackupLocal on the thread held in thbackup, which updates the form through Invoke. The CD path
' runs BackupForCD once, guarded by DataPrepared, to write the parts into TmpDir. StartCdburning
' then burns them disc by disc, tracking progress in FilesBurnedonDisk, TotalFilestoBurn and
' DiskCount, and calls itself or EraseMedia for each further disc. Both backup routines share the
' fback service object and clear its part list once it is no longer open.
Imports System.IO
Imports FirebirdSql.Data.Firebird


Partial Public Class frmbackupWoz
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Turns the Next and Back buttons on or off together; BackupNow passes False so the wizard
    ''' cannot be navigated while a backup is starting.
    ''' </summary>
    Private Sub EnableCmd(ByVal cmdstat As Boolean)
        cmdNext.Enabled = cmdstat
        cmdback.Enabled = cmdstat

    End Sub

    ''' <summary>
    ''' Returns True only when the tab at index 1 is showing and every check for the chosen
    ''' destination passes. Index 0, any other index, a failed check or an exception all leave the
    ''' result False. Each failed check shows its own message and jumps to Exit_Sub, which skips the
    ''' assignment of True.
    ''' </summary>
    Private Function CheckData() As Boolean
        Try
            CheckData = False
            Select Case TBbackup.SelectedIndex
                Case 0
                    GoTo Exit_Sub
                Case 1
                    If Trim(txtFilename.Text) = "" Then
                        MessageBox.Show("Please enter a backup name.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        GoTo Exit_Sub
                    End If
                    If OptLocal.Checked Then
                        If Trim(txtLocation.Text) = "" Then
                            MessageBox.Show("Please select a backup location.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            GoTo Exit_Sub
                        End If
                        ' A size is required only when the split box is ticked; an empty size with
                        ' splitting off is accepted.
                        If ChkSplit.Checked And Trim(cmbfilesize.Text) = "" Then
                            MessageBox.Show("Please select a size for splitting the backup file.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            GoTo Exit_Sub
                        End If
                        ' The backup goes into a folder named after the backup under the chosen
                        ' location, so an existing folder of that name is refused rather than
                        ' reused.
                        Dim filepath As String = txtLocation.Text & "\" & txtFilename.Text
                        If Directory.Exists(filepath) Then
                            MessageBox.Show("Backup name provided already exists. Please select a different backup name or select different location for backup.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            GoTo Exit_Sub
                        End If
                    ElseIf OptCDDVD.Checked Then
                        If CmbDevicelist.Items.Count = 0 Then
                            MessageBox.Show("No device detected.  Backup cannot proceed.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            GoTo Exit_Sub
                        End If
                        ' The drive must report ready before the remaining disc checks run;
                        ' otherwise the user is asked for media and the check fails.
                        If Not MagicCD.TestUnitReady Then
                            MessageBox.Show("Please insert a  blank media to continue.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            GoTo Exit_Sub
                        End If

                        If cmdsplitCD.SelectedIndex = -1 Then
                            MessageBox.Show("Please select a size per disk.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            GoTo Exit_Sub
                        End If
                        ' The first three characters of the selected device text, trimmed, serve
                        ' as the root to which the backup name is appended for the same
                        ' existing-folder test.
                        Dim filepath As String = CmbDevicelist.Text.Substring(0, 3).Trim & txtFilename.Text
                        If Directory.Exists(filepath) Then
                            MessageBox.Show("Backup name provided already exists. Please select a different backup name or select different location for backup.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            GoTo Exit_Sub
                        End If
                    End If
                Case Else
                    GoTo Exit_Sub
            End Select
            CheckData = True
Exit_Sub:
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Check Data", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function

    ''' <summary>
    ''' Work starts here only for the local destination: the status image changes and BackupLocal
    ''' runs on a new thread kept in thbackup, so the form stays responsive. With the CD option
    ''' selected this method starts nothing.
    ''' </summary>
    Private Sub BackupNow()
        Try
            EnableCmd(False)
            ' Lets the form repaint the disabled buttons before the worker thread begins.
            Application.DoEvents()
            If OptLocal.Checked Then
                PicStatusImage.Image = customImage(3)
                Application.DoEvents()
                thbackup = New System.Threading.Thread(AddressOf BackupLocal)
                thbackup.Start()
            End If

            Application.DoEvents()
            Exit Sub
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Backupnow")
            lblmessage.Text = "Backup did not complete due to some errors"
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Burns one disc's worth of parts and is re-entered for every further disc. The database parts
    ''' are produced only once, because DataPrepared stays True after BackupForCD succeeds.
    ''' FilesBurnedonDisk tells each call which part comes next, and DiskCount numbers the volume
    ''' label.
    ''' </summary>
    Private Sub StartCdburning()
        Dim dirstructure As String = "\"
        Dim bSucceeded As Boolean
        Try
            CmdCancel.Text = ("&Cancel")
            If Not DataPrepared Then
                If Not BackupForCD() Then
                    Exit Sub
                End If
            End If
            ' Each call advances the disc number, so the first disc is 1 and the disc requested
            ' after it is 2.
            If DiskCount = 0 Then
                DiskCount = 1
            Else
                DiskCount += 1

            End If
            Application.DoEvents()
' Control returns to this label whenever a new disc has been loaded, so the compilation is cleared
' and rebuilt for that disc.
FirstDisk:
            MagicCD.ClearAll()
            'import previous sessions
            Dim importResult As Integer
            ' When the disc reports earlier sessions and Writeable is True, session 0 is imported.
            ' A result of 0 is treated as failure: the user is told to change the disc and the
            ' whole setup restarts at FirstDisk.
            If MagicCD.SessionsOnDisc > 0 And MagicCD.Writeable = True Then
                importResult = MagicCD.ImportSession(0S, "\")
                lblmessage.Text = "Importing previous sessions"
                If importResult = 0 Then
                    PicStatusImage.Image = customImage(6)
                    MessageBox.Show("Previous sessions on this media could not be imported.  Please insert a new empty media", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    PicStatusImage.Image = customImage(1)
                    GoTo FirstDisk
                End If
            End If


            ' A trailing backslash is removed from the backup name before it is used as a folder
            ' name on the disc. Files go into that folder only when CreateDir returns True;
            ' otherwise they go into the root.
            Dim tmpDirname As String = IIf(txtFilename.Text.EndsWith("\"), txtFilename.Text.Substring(0, txtFilename.Text.Length - 1), txtFilename.Text)
            If MagicCD.CreateDir(dirstructure, tmpDirname) = True Then
                dirstructure += tmpDirname
            End If

            ' The volume label carries the disc number, so each disc of a multi-disc set gets a
            ' different label.
            MagicCD.VolumeId = "Docsvault_Backup" & DiskCount.ToString
            MagicCD.JolietFileSystem = True
            MagicCD.BurnProof = True
            MagicCD.FinalizeDisc = chkfinalize.Checked
            ' Free space is counted in 2048-byte blocks; for example, 300,000 free blocks give
            ' 614,400,000 bytes. Each inserted file's length is subtracted from this running
            ' figure.
            Dim disksize As Long = MagicCD.FreeBlocksOnDisc * 2048L
            Dim tmpspeed As Short
            Dim strFile As String
            Dim finfo As FileInfo
            Dim flen As Long
            Dim i As Integer
            lblmessage.Text = "Adding files to compilation"
            ' The speed is left unchanged when nothing is selected. Otherwise MAX maps to 0, and
            ' any other entry is read from its first two characters, so an entry beginning with 48
            ' sets 48.
            If Not cbSpeed.SelectedIndex = -1 Then
                If cbSpeed.Text.ToUpper <> "MAX" Then
                    tmpspeed = cbSpeed.Text.Substring(0, 2)

                Else
                    tmpspeed = 0 'for max write speed
                End If
                MagicCD.WriteSpeed = tmpspeed
            End If
            'insert dvf file

            If FilesBurnedonDisk = 0 Then
                ' Only the first disc, where no part has been burned yet, receives the
                ' configuration file and the first part. The configuration file is added only if
                ' it fits, and its length is then taken off the free space.
                strFile = TmpDir & "\DVbakconf.dvf"
                finfo = New FileInfo(strFile)
                flen = finfo.Length
                If disksize > flen Then
                    disksize -= flen
                    If MagicCD.InsertFileW(dirstructure, strFile) Then
                        lblmessage.Text = "Files inserted"
                    End If
                    bSucceeded = True
                End If
                'insert backup file
                strFile = BackupFilename
                finfo = New FileInfo(strFile)
                flen = finfo.Length
                ' The first part has no number in its name, so it is added here rather than in the
                ' loop below. Once it is on the disc, FilesBurnedonDisk becomes 1 and the loop
                ' starts with part 1. If it does not fit, the disc is ejected and the user must
                ' load another before the setup restarts.
                If disksize > flen Then
                    If MagicCD.InsertFileW(dirstructure, strFile) Then
                        lblmessage.Text = "Files inserted"
                    End If
                    disksize -= flen
                    FilesBurnedonDisk += 1
                    bSucceeded = True
                Else
                    PicStatusImage.Image = customImage(6)
                    MagicCD.EjectMedium()
                    ' The prompt repeats until the user either loads a disc, which restarts at
                    ' FirstDisk once the drive reports ready, or confirms cancelling, which aborts
                    ' the thread held in thbackup and leaves the prompt.
                    Do
                        If MessageBox.Show("Please insert an empty media and click OK to continue.", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = Windows.Forms.DialogResult.OK Then
                            MagicCD.LoadMedium()
                            Application.DoEvents()
                            Do Until MagicCD.TestUnitReady()
                            Loop
                            PicStatusImage.Image = customImage(1)
                            GoTo FirstDisk
                        Else
                            If MessageBox.Show("This process cannot be resumed.  Are you sure you want to cancel?", Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                thbackup.Abort()
                                Exit Do
                            End If
                        End If
                    Loop
                End If
            End If
            ' Later parts are named from the first part's path with the index inserted before
            ' .gbk, so part 2 of name.gbk is name2.gbk. Parts are added while they fit, and the
            ' first one that does not ends the loop with i still pointing at it.
            For i = FilesBurnedonDisk To TotalFilestoBurn - 1

                strFile = BackupFilename.Substring(0, BackupFilename.LastIndexOf(".")) & i & ".gbk"
                finfo = New FileInfo(strFile)
                flen = finfo.Length
                If disksize > flen Then
                    If MagicCD.InsertFileW(dirstructure, strFile) Then
                        lblmessage.Text = "Files inserted"
                    End If
                    disksize -= flen
                    FilesBurnedonDisk += 1
                    bSucceeded = True
                    ' When the last part fits, the disc is prepared and burned at once and the
                    ' method returns, so the burn further down does not run a second time.
                    If i = TotalFilestoBurn - 1 Then
                        MagicCD.Prepare()
                        Dim bburn As Boolean = MagicCD.Burn
                        lblmessage.Text = "Burning backup to media"
                        DeviceisBurning = True
                        Exit Sub
                    End If
                Else
                    Exit For
                End If
            Next
            ' After a part that did not fit, FilesBurnedonDisk is set to that part's index so the
            ' next disc resumes there. For example, with 5 parts and room for the first part plus
            ' parts 1 and 2, i stops at 3 and the next call starts from part 3. If the loop had
            ' nothing to do, as with a single-part backup, i equals its starting value and the
            ' disc is burned with what was added above.
            If bSucceeded Then
                FilesBurnedonDisk = i
                MagicCD.Prepare()
                Dim bburn As Boolean = MagicCD.Burn
                lblmessage.Text = "Burning backup to media"
                DeviceisBurning = True
            Else
                ' Nothing could be added to this disc, so it is ejected and the user is asked for
                ' another. With erasing enabled, a used disc goes to EraseMedia; otherwise
                ' StartCdburning is called again for the new disc.
                Do
                    PicStatusImage.Image = customImage(6)
                    MagicCD.EjectMedium()
                    If MessageBox.Show(Me, "Not enough disk space available. Insert a new disk", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = Windows.Forms.DialogResult.OK Then
                        MagicCD.LoadMedium()
                        Application.DoEvents()
                        Do Until MagicCD.TestUnitReady()
                        Loop
                        PicStatusImage.Image = customImage(1)

                        If chkerasecd.Checked = True Then
                            ' A disc is treated as blank when all its blocks are free or no
                            ' session is reported; only a non-blank disc is sent to EraseMedia.
                            If MagicCD.TotalBlocksOnDisc = MagicCD.FreeBlocksOnDisc Or MagicCD.SessionsOnDisc = 0 Then 'blank medium
                                StartCdburning()
                            Else
                                EraseMedia()
                            End If
                        Else
                            StartCdburning()
                        End If
                        Exit Do
                    Else
                        If MessageBox.Show(Me, "This process cannot be resumed.  Are you sure you want to cancel?", Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                            thbackup.Abort()
                            Exit Do
                        End If
                    End If

                Loop
            End If
        Catch ex As Exception

            ' Error number 5 is reported as a user abort, and any other error shows its message
            ' and number. In both cases the Cancel button is re-enabled and the status image is
            ' hidden.
            Select Case Err.Number
                Case 5

                    MessageBox.Show("Backup aborted by user.", Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    lblmessage.Text = "Backup aborted by user."
                    CmdCancel.Enabled = True
                    CmdCancel.Text = ("&Close")
                    PicStatusImage.Visible = False
                Case Else
                    MessageBox.Show(ex.Message & "  " & Err.Number, "Backup CD")
                    CmdCancel.Enabled = True
                    PicStatusImage.Visible = False
            End Select
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Runs the database backup into TmpDir as parts sized for the chosen disc size, then writes
    ''' the configuration file beside them. It records the first part's path, the part count and a
    ''' zero burned count for StartCdburning. Returns True only if all of this completes; on an
    ''' exception the message is shown and False is returned.
    ''' </summary>
    Private Function BackupForCD() As Boolean
        Dim i As Integer
        Dim Bakfilelen As Long
        Dim strFname As String
        Dim partSize As Long
        Dim firstPartPath As String
        If Not Directory.Exists(TmpDir) Then
            Directory.CreateDirectory(TmpDir)
        End If
        ' The first part keeps the backup name, with .gbk added when missing; later parts insert
        ' their index before the extension.
        firstPartPath = TmpDir & "\" & IIf(txtFilename.Text.EndsWith(".gbk"), txtFilename.Text, txtFilename.Text & ".gbk")

        Dim dbFile As New System.IO.FileInfo(DBPath & "\DV Docs\docsdb.fdb")


        BackupForCD = False

        Try
            CmdCancel.Text = ("&Cancel")

            lblmessage.Text = "Preparing data for backup."
            'get sources...

            Bakfilelen = dbFile.Length
            Application.DoEvents()

            fback.ConnectionString = ConnStr.ToString
            'set the options...
            fback.Verbose = True
            fback.Options = FirebirdSql.Data.Firebird.Services.FbBackupFlags.IgnoreLimbo
            ' first backup file	
            i = 0
            ' The part size is read from the first three characters of the size selection and
            ' multiplied by 1024 twice, so 650 gives 681,574,400 bytes.
            partSize = Val(cmdsplitCD.Text.Substring(0, 3))
            partSize = partSize * 1024
            partSize = partSize * 1024
            Dim colBackups As New Microsoft.VisualBasic.Collection
            ' One part is added for each part size of the database file's length, and the Do loop
            ' always makes at least one. For example, a 1,500,000,000-byte file with
            ' 681,574,400-byte parts leaves 818,425,600, then 136,851,200, then a negative figure.
            ' That gives three parts: name.gbk, name1.gbk and name2.gbk.
            Do
                strFname = firstPartPath.Substring(0, firstPartPath.LastIndexOf(".")) & IIf(i > 0, i, "") & ".gbk"
                colBackups.Add(New FirebirdSql.Data.Firebird.Services.FbBackupFile(strFname, partSize))

                Bakfilelen -= partSize
                i += 1
            Loop Until Bakfilelen <= 0
            fback.BackupFiles.AddRange(colBackups)
            ' The backup runs to completion here, and the configuration file is written only
            ' afterwards, so its last line, the size of TmpDir, includes the finished parts.
            fback.Execute()

            Dim objWriter As System.IO.StreamWriter
            objWriter = System.IO.File.CreateText(TmpDir & "\DVbakconf.dvf")

            ' The configuration file holds five lines: part count, backup file name, date and
            ' time, part size in bytes, and the total size of TmpDir.
            objWriter.WriteLine(fback.BackupFiles.Count)
            objWriter.WriteLine(IIf(txtFilename.Text.EndsWith(".gbk"), txtFilename.Text, txtFilename.Text & ".gbk"))
            objWriter.WriteLine(Format(Now, "MM/dd/yyyy, hh:mm tt"))
            objWriter.WriteLine(partSize)
            objWriter.WriteLine(dirSize(TmpDir))
            objWriter.Close()

            ' These values hand the prepared set to StartCdburning; DataPrepared keeps later calls
            ' from running the backup again.
            BackupFilename = firstPartPath
            TotalFilestoBurn = fback.BackupFiles.Count
            FilesBurnedonDisk = 0
            DataPrepared = True
            BackupForCD = True

            Exit Function

        Catch ex As Exception

            Select Case Err.Number
                Case 5
                    MessageBox.Show("Backup aborted by user", Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    lblmessage.Text = "Backup aborted by user"
                    CmdCancel.Enabled = True

                Case Else
                    MessageBox.Show(ex.Message & "  " & Err.Number, "Backup for CD")
                    CmdCancel.Enabled = True
                    CmdCancel.Text = ("&Close")
            End Select

        Finally

            ' The part list is cleared after each run, once the service has closed, so the next
            ' backup does not append to the old parts.
            If fback.State <> FirebirdSql.Data.Firebird.Services.FbServiceState.Open Then

                fback.BackupFiles.Clear()

            End If

        End Try
    End Function

    ''' <summary>
    ''' Runs on the worker thread. It creates a folder named after the backup under the chosen
    ''' location, backs the database up into parts inside it, and then writes the configuration file
    ''' there through Writeconfig. Whatever the outcome, the Finally block turns Cancel into Close
    ''' and hides the status controls.
    ''' </summary>
    Private Sub BackupLocal()

        Dim FBLen As Long
        Dim strFname As String
        Dim partSize As Integer
        Dim BackupLocation As String
        Dim BackupDirectory As String

        'build backupdirectory structure

        Dim structurepath As String
        ' This runs on the worker thread that BackupNow starts, so the form's controls are read
        ' and written on their own thread, through Invoke.
        Invoke(New MethodInvoker(Sub()
                                     structurepath = IIf(txtFilename.Text.EndsWith(".gbk"), "\" & txtFilename.Text, "\" & txtFilename.Text & ".gbk")
                                     BackupLocation = IIf(txtLocation.Text.EndsWith("\"), txtLocation.Text.Substring(0, txtLocation.TextLength - 1), txtLocation.Text)
                                     BackupDirectory = BackupLocation & "\" & txtFilename.Text
                                 End Sub))

        partSize = 0

        Try
            Directory.CreateDirectory(BackupDirectory)

            ' BackupLocation now points to the first part, the backup name with .gbk inside the
            ' new folder.
            BackupLocation = BackupDirectory & structurepath
            Invoke(New MethodInvoker(Sub() CmdCancel.Text = ("&Cancel")))

            FBLen = FileLen(DBPath & "\DV Docs\docsdb.fdb")

            Invoke(New MethodInvoker(Sub() lblmessage.Text = "Preparing for backup"))
            'get sources...
            Application.DoEvents()

            fback.ConnectionString = ConnStr.ToString
            'set the options...
            fback.Verbose = True
            fback.Options = FirebirdSql.Data.Firebird.Services.FbBackupFlags.IgnoreLimbo
            ' first backup file	
            Dim i As Integer = 0
            ' Parts are fixed at 1024*1024*1024 = 1,073,741,824 bytes, which still fits in the
            ' Integer partSize. A 2,684,354,560-byte database therefore leaves 1,610,612,736, then
            ' 536,870,912, then a negative figure, giving three parts.
            partSize = 1024
            partSize = partSize * 1024
            partSize = partSize * 1024

            Dim colBackups As New Microsoft.VisualBasic.Collection
            Do
                strFname = BackupLocation.Substring(0, BackupLocation.LastIndexOf(".")) & IIf(i > 0, i, "") & ".gbk"
                colBackups.Add(New FirebirdSql.Data.Firebird.Services.FbBackupFile(strFname, partSize))
                FBLen -= partSize
                i += 1
            Loop Until FBLen <= 0

            fback.BackupFiles.AddRange(colBackups)
            Invoke(New MethodInvoker(Sub() lblmessage.Text = "Backing up data. This may take longer depending on the size of documents repository"))
            fback.Execute()
            Invoke(New MethodInvoker(Sub() lblmessage.Text = "Backup completed successfully"))

            'writing conf file for backup

            Dim backuplength As Long = dirSize(BackupDirectory)
            If partSize = 0 Then
                partSize = backuplength
            End If
            ' The configuration path is built only after the folder size has been measured. The
            ' name passed to Writeconfig drops the leading backslash of structurepath.
            BackupDirectory = BackupDirectory & "\DVbakconf.dvf"
            Writeconfig(structurepath.Substring(1, structurepath.Length - 1), fback.BackupFiles.Count, partSize, BackupDirectory, backuplength)
            Exit Sub

        Catch ex As Exception
            ' Error number 5 is treated as a user abort; other errors show their message and
            ' number before the Finally block resets the form.
            Select Case Err.Number
                Case 5
                    MessageBox.Show("Backup aborted by user", Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Invoke(New MethodInvoker(Sub()
                                                 lblmessage.Text = "Backup aborted by user"
                                                 CmdCancel.Enabled = True
                                             End Sub))
                Case Else
                    MessageBox.Show(ex.Message & "  " & Err.Number, "Backup Local")
                    Invoke(New MethodInvoker(Sub() lblmessage.Text = "Backup failed due to errors "))
            End Select


        Finally
            If fback.State <> FirebirdSql.Data.Firebird.Services.FbServiceState.Open Then

                fback.BackupFiles.Clear()

            End If
            Invoke(New MethodInvoker(Sub()
                                         CmdCancel.Text = ("&Close")
                                         PicStatusImage.Visible = False
                                         lblStatus.Visible = False
                                     End Sub))

        End Try
    End Sub

    ''' <summary>
    ''' Erases a used rewritable disc according to the chosen erase type. It burns directly when
    ''' erasing is off, or when the disc cannot be erased but still has free blocks. A full disc
    ''' that cannot be erased is ejected, and the loop examines the next one.
    ''' </summary>
    Private Sub EraseMedia()

        Try
            Do
                If chkerasecd.Checked Then
                    If MagicCD.Erasable Then
                        ' Erasing happens only when some blocks are in use, and this branch ends
                        ' the loop without starting a burn.
                        If MagicCD.FreeBlocksOnDisc <> MagicCD.TotalBlocksOnDisc Then
                            If cmberasetype.SelectedIndex = 0 Then 'entire media 
                                MagicCD.EraseDisc(True)
                            End If
                            If cmberasetype.SelectedIndex = 1 Then 'partial-erase is sessions 
                                MagicCD.EraseDisc(False)
                            End If
                            lblmessage.Text = "Erasing medium"
                        End If
                        Exit Do

                    Else 'not erasable

                        ' A write-once disc with free blocks is burned; a full one is ejected.
                        If MagicCD.FreeBlocksOnDisc <> 0 Then
                            StartCdburning()
                            Exit Do
                        End If
                        MagicCD.EjectMedium()
                        MessageBox.Show("Please insert an empty media to continue", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)


                    End If
                Else
                    StartCdburning()

                    Exit Do
                End If

            Loop
        Catch ex As Exception

            ' Error 5 is reported as an abort and anything else as a failure, matching the other
            ' routines.
            Select Case Err.Number
                Case 5
                    MessageBox.Show("Backup aborted by user", Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    lblmessage.Text = "Backup aborted by user"
                    CmdCancel.Enabled = True

                Case Else
                    MessageBox.Show(ex.Message & "  " & Err.Number, "Backup Local")
                    lblmessage.Text = "Backup failed due to errors "
            End Select

        Finally
        End Try
    End Sub

End Class
