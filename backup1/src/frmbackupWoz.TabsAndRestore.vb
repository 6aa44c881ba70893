' Drives a tabbed wizard form that backs up or restores a Firebird database, either to a local
' folder or to CD/DVD media. MovenextTab and MoveBackTab step between tab 0 (backup or restore), 1
' (file name and location), 2 (run now or schedule), 3 (progress) and 4 (restore source), and set
' the Next and Back buttons to match. Long jobs run on the worker thread held in thbackup. Both
' restore paths follow one order: CreateSafePoint(False) moves the live docsdb.fdb aside as
' Restorepoint.111, and fRestore rebuilds the database from the .gbk parts named in DVbakconf.dvf.
' CreateSafePoint(True) then tests the result and deletes the copy, while RevertSafePoint puts the
' copy back on any failure. Backup and schedule settings are stored under the current user's
' registry key.
Imports FirebirdSql.Data.Firebird.Services
Imports FirebirdSql.Data.Firebird
Imports FirebirdSql.Data
Imports System.Threading
Imports System.IO
Imports System.Security.Permissions
Imports System.Management
Imports Microsoft.Win32
Imports MCDBURNERCONLib
Imports System.Drawing.Imaging


Partial Public Class frmbackupWoz
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Advances the wizard one step from the current tab and, on the last step of each path, starts
    ''' the work. Any exception is shown in a message box and leaves the tab unchanged from the
    ''' point where it was thrown.
    ''' </summary>
    Private Sub MovenextTab()
        Try

            Select Case TBbackup.SelectedIndex
                Case 0
                    If optBackup.Checked = True Then
                        TBbackup.SelectedIndex = 1
                        txtFilename.Focus()
                        ' The default name embeds the date and time with "/" turned into "-" and
                        ' ":" into ".", because Windows file names may not contain those
                        ' characters.
                        If txtFilename.Text.Length = 0 Then txtFilename.Text = "Docsvault Backup " & Replace(FormatDateTime(Today, DateFormat.ShortDate), "/", "-") & " " & Replace(Format(Now, "hh:mm tt"), ":", ".")
                        If txtLocation.Text.Length = 0 Then txtLocation.Text = backupLocation
                        Application.DoEvents()
                        If CmbDevicelist.Items.Count > 0 Then CmbDevicelist.SelectedIndex = 0
                    ElseIf optRestore.Checked = True Then
                        TBbackup.SelectedIndex = 4

                        If txtrestorepath.Text.Length = 0 Then
                            ' Prefills the restore tab from the last saved RestoreLocation, but
                            ' only when that folder still holds a DVbakconf.dvf. Only the first
                            ' three lines are shown here: a part count of "1" means a single-file
                            ' backup, then the first file name, then the backup date.
                            If File.Exists(RestoreLocation & "\DVbakconf.dvf") Then
                                txtrestorepath.Text = RestoreLocation
                                Dim fstr As StreamReader
                                Dim fDetails(4) As String
                                fstr = File.OpenText(txtrestorepath.Text & "\DVbakconf.dvf")
                                fDetails(0) = fstr.ReadLine
                                fDetails(1) = fstr.ReadLine
                                fDetails(2) = fstr.ReadLine
                                fDetails(3) = fstr.ReadLine
                                fstr.Close()
                                lblfiledescription1.Text = "Restore Type: " & IIf(fDetails(0) = "1", "Single file restore", "Multiple file restore")
                                lblfilename1.Text = "     File Name:  " & fDetails(1)
                                lbldatetime1.Text = "Backup Date:  " & fDetails(2)
                            End If
                        End If
                        cmdNext.Text = "&Start"
                        OptFileRestore.Focus()
                    End If

                Case 1
                    If CheckData() = False Then Exit Sub

                    'Move to progress tab
                    If OptLocal.Checked Then
                        ' chkDriveSpace(True) checks the chosen local location; a failing check
                        ' keeps the user on tab 1.
                        If chkDriveSpace(True) = True Then
                            TBbackup.SelectedIndex = 2
                            cmdNext.Text = "&Start"
                            optbackupnow.Focus()
                        Else
                            MessageBox.Show("The selected backup location drive does not have enough space.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    End If
                    If OptCDDVD.Checked Then
                        ' Burning to media still needs local disk space, which
                        ' chkDriveSpace(False) checks before the progress tab is shown.
                        If chkDriveSpace(False) = False Then
                            MessageBox.Show("CD/DVD media backup could not be started because of not enough local disk space.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If

                        Application.DoEvents()
                        PicStatusImage.Image = customImage(1)
                        Application.DoEvents()
                        TBbackup.SelectedIndex = 3

                        If chkerasecd.Checked = True Then
                            ' When the disc reports all blocks free or no sessions, the erase step
                            ' is skipped and burning starts at once. Otherwise EraseMedia runs
                            ' first on the worker thread.
                            If MagicCD.TotalBlocksOnDisc = MagicCD.FreeBlocksOnDisc Or MagicCD.SessionsOnDisc = 0 Then
                                thbackup = New Threading.Thread(AddressOf StartCdburning)
                                thbackup.Start()
                            Else
                                thbackup = New Threading.Thread(AddressOf EraseMedia)
                                thbackup.Start()
                            End If
                        Else
                            thbackup = New Threading.Thread(AddressOf StartCdburning)
                            thbackup.Start()
                        End If

                        ' The job now runs on thbackup, so this button acts as an abort rather
                        ' than a way out of the wizard.
                        CmdCancel.Text = "&Cancel"
                    End If

                Case 2 'schdule tab
                    If optbackupnow.Checked = True Then
                        ' OpenSubKey returns Nothing when Software\IXTETOR is missing; SetValue
                        ' then throws and the Catch below shows the message. RestoreLocation is
                        ' saved as the backup folder plus the file name, the same value the
                        ' restore path later replaces with the folder holding DVbakconf.dvf.
                        Registry.CurrentUser.OpenSubKey("Software\IXTETOR", True).SetValue("BackupLocation", txtLocation.Text)
                        Registry.CurrentUser.OpenSubKey("Software\IXTETOR", True).SetValue("RestoreLocation", txtLocation.Text & "\" & txtFilename.Text)
                        TBbackup.SelectedIndex = 3
                        Application.DoEvents()
                        ' BackupNow runs on the calling UI thread, unlike the CD/DVD and restore
                        ' jobs, which are started on thbackup.
                        BackupNow()

                    ElseIf optSchedule.Checked = True Then

                        ' A schedule is saved only when checkSchDATA finds the weekly or monthly
                        ' choice complete.
                        If checkSchDATA() = False Then Exit Sub

                        'Get user info
                        Registry.CurrentUser.OpenSubKey("Software\IXTETOR", True).SetValue("BackupLocation", txtLocation.Text)
                        Registry.CurrentUser.OpenSubKey("Software\IXTETOR", True).SetValue("RestoreLocation", txtLocation.Text & "\" & txtFilename.Text)
                        Dim sform As New frmgetuser
                        ' The dialog's answer is split on the first comma into user name and
                        ' password. An answer with no comma makes strArray(1) throw, and the Catch
                        ' below reports it.
                        Dim strUser As String = sform.showForm(Me)
                        Dim strArray() As String = Split(strUser, ",")
                        usrname = strArray(0)
                        strusrpassword = strArray(1)
                        sform.Dispose()
                        Application.DoEvents()

                        'Write config to regiistry
                        SetBackupParams()
                        SetScheduleedTask()

                    End If

                Case 4
                    Application.DoEvents()
                    If OptFileRestore.Checked = True Then
                        If txtrestorepath.Text.Trim = "" Then
                            MessageBox.Show("Please select a backup file to be restored.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If

                        ' restoreCheck(True) returns 0 when the database drive has room; any other
                        ' value stops the restore here.
                        If restoreCheck(True) <> 0 Then
                            MessageBox.Show("Not enough space availble on the database location drive.", Title, MessageBoxButtons.OK)
                            Exit Sub
                        End If
                        ' The chosen folder is saved so the next visit to this tab can prefill it
                        ' through the check near the top of this method.
                        Registry.CurrentUser.OpenSubKey("Software\IXTETOR", True).SetValue("RestoreLocation", txtrestorepath.Text)
                        PicStatusImage.Image = customImage(4)
                        EnableCmd(False)
                        TBbackup.SelectedIndex = 3
                        thbackup = New Threading.Thread(AddressOf RestoreBackup)
                        thbackup.Start()
                    ElseIf OptRestoreCDDvd.Checked = True Then
                        If cmbdrivelist.SelectedIndex = -1 Then
                            MessageBox.Show("Please select a drive.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                        If cmbRestorepoint.SelectedIndex = -1 Then
                            MessageBox.Show("Please select a backup folder.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If

                        ' Result 1 means the database drive lacks space and 2 means the local
                        ' temporary area does. Any other value lets the restore go ahead.
                        Select Case restoreCheck(False)
                            Case 1
                                MessageBox.Show("Not enough space availble on the database location drive.", Title, MessageBoxButtons.OK)
                                Exit Sub
                            Case 2
                                MessageBox.Show("CD/DVD media restore could not be started because of not enough local disk space.", Title, MessageBoxButtons.OK)
                                Exit Sub

                        End Select


                        PicStatusImage.Image = customImage(2)

                        TBbackup.SelectedIndex = 3

                        thbackup = New Threading.Thread(AddressOf RestorefromCDDVD)
                        thbackup.Start()
                    End If
            End Select

            ' At most one side of this Xor can be true, so Next is disabled on the progress tab
            ' (3) and on any tab above 4, and enabled elsewhere.
            If ((TBbackup.SelectedIndex > 4) Xor TBbackup.SelectedIndex = 3) = True Then
                cmdNext.Enabled = False
            Else
                cmdNext.Enabled = True
            End If
            ' Back is disabled on the first tab and on the progress tab, so a running job cannot
            ' be left through the wizard.
            If ((TBbackup.SelectedIndex = 0) Xor TBbackup.SelectedIndex = 3) = True Then
                cmdback.Enabled = False
            Else
                cmdback.Enabled = True
            End If

            ' A backup that has reached the progress tab never re-enables Next, whatever the
            ' checks above decided.
            If optBackup.Checked And TBbackup.SelectedIndex = 3 Then cmdNext.Enabled = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Movetabs", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Returns True only when the schedule is complete. Index 1 (weekly) needs one of the days
    ''' of the week ticked; the checks stop at the first ticked day. Index 2 (monthly) needs a day of
    ''' the month. Any other index needs nothing more. An exception gives False.
    ''' </summary>
    Private Function checkSchDATA() As Boolean
        Try
            ' Any path that reaches Exit Function returns the Boolean default False, which is the
            ' failure result the callers test for.
            Dim bComplete As Boolean
            Dim btemp As Boolean
            bComplete = False
            Select Case cmbschedule.SelectedIndex
                Case 1
                    If btemp = False Then btemp = chkmonday.Checked
                    If btemp = False Then btemp = chktuesday.Checked
                    If btemp = False Then btemp = chkwednesday.Checked
                    If btemp = False Then btemp = chkthursday.Checked
                    If btemp = False Then btemp = chkfriday.Checked
                    If btemp = False Then btemp = chksaturday.Checked
                    If btemp = False Then btemp = chksunday.Checked
                    If btemp = False Then
                        MessageBox.Show("Please select a day of week to schedule backup", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Function
                    End If
                Case 2
                    If cmbdayofmonth.SelectedIndex = -1 Then
                        MessageBox.Show("Please select a day in month to schedule backup", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Function
                    End If
            End Select
            bComplete = True
            Return bComplete

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Check Data")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' With False, moves docsdb.fdb aside as Restorepoint.111. An existing Restorepoint.111 is kept
    ''' as it is and counts as success. With True, opens the restored database and reads the cabinet
    ''' table as a test. If the test passes the safety copy is deleted; if it fails the copy is put
    ''' back and the form is closed through the Cancel button. Returns False whenever it leaves
    ''' through Exit Function.
    ''' </summary>
    Private Function CreateSafePoint(Optional ByVal BRemoveSafepoint As Boolean = False) As Boolean
        Dim cmd As New Firebird.FbCommand("Select * from cabinet", conn)
        Dim bComplete As Boolean = False
        Try

            If BRemoveSafepoint = False Then
                If File.Exists(DBPath & "\DV Docs\Restorepoint.111") Then
                    bComplete = True
                Else
                    ' Rename moves the file, so docsdb.fdb no longer exists until the restore
                    ' writes a new one.
                    Rename(DBPath & "\DV Docs\docsdb.fdb", DBPath & "\DV Docs\Restorepoint.111")
                    bComplete = True
                End If
            Else
                If BRemoveSafepoint = True Then
                    OpenDBConnection(DBPath & "\DV Docs\docsdb.fdb")
                    conn.Open()
                    Dim read As Firebird.FbDataReader = cmd.ExecuteReader
                    ' A reader that comes back closed counts as a failed test; the safety copy is
                    ' restored before the form is closed.
                    If read.IsClosed Then
                        MessageBox.Show("Database test failed Click OK to revert the database", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        RevertSafePoint()
                        CmdCancel.Text = "&Close"
                        CmdCancel.PerformClick()
                        Exit Function
                    End If
                    read.Close()
                    ' The copy is deleted only after the query succeeds, so a broken restore can
                    ' still be rolled back up to this point.
                    Kill(DBPath & "\DV Docs\Restorepoint.111")
                    bComplete = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CreatesafePoint", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' A restored database that cannot be queried is replaced by the safety copy.
            If BRemoveSafepoint Then RevertSafePoint()
            Exit Function
        Finally
            ' The command is disposed and the connection closed on every path, including the early
            ' exits above.
            cmd.Dispose()
            conn.Close()
        End Try
        Return bComplete
    End Function

    ''' <summary>
    ''' This line order is the DVbakconf.dvf format that the restore code reads back: part count,
    ''' first file name, backup date, split size, backup size. An error is shown, and the backup
    ''' reported as failed.
    ''' </summary>
    Private Sub Writeconfig(ByVal fname As String, ByVal strNoofParts As Int32, ByVal splitsize As Long, ByVal TargetLocation As String, ByVal backupsize As Long)
        Try
            Dim writer As StreamWriter
            writer = File.CreateText(TargetLocation)
            ' Each value goes on its own line so the restore code can read them back with ReadLine
            ' in the same order.
            writer.WriteLine(strNoofParts)
            writer.WriteLine(fname)
            writer.WriteLine(Format(Now, "MM/dd/yyyy, hh:mm tt"))
            writer.WriteLine(splitsize)
            writer.WriteLine(backupsize)
            writer.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Writeconfig")
            ' Invoke updates the label on the form's UI thread, because this method can be called
            ' from the backup worker thread.
            Invoke(New MethodInvoker(Sub() lblmessage.Text = "Backup failed due to errors "))
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Puts the safety copy Restorepoint.111, when there is one, back as docsdb.fdb after a failed
    ''' restore.
    ''' </summary>
    Private Sub RevertSafePoint()
        ' The connection is closed first so the database file is not held open while it is deleted
        ' or replaced.
        conn.Close()
        If File.Exists(DBPath & "\DV Docs\Restorepoint.111") = False Then Exit Sub
        ' Rename fails when the target exists, so any partly restored docsdb.fdb is removed before
        ' the safety copy takes its name.
        If File.Exists(DBPath & "\DV Docs\docsdb.fdb") Then Kill(DBPath & "\DV Docs\docsdb.fdb")
        Rename(DBPath & "\DV Docs\Restorepoint.111", DBPath & "\DV Docs\docsdb.fdb")
    End Sub

    ''' <summary>
    ''' Runs on thbackup and restores from the folder in txtrestorepath. It reads DVbakconf.dvf,
    ''' lists every part file, and runs the Firebird restore with Replace over the live database
    ''' path.
    ''' </summary>
    Private Sub RestoreBackup()
        Dim TargetLocation As String
        TargetLocation = txtrestorepath.Text


        Try

            CmdCancel.Text = "&Cancel"

            lblmessage.Text = "Preparing data for restore"
            ' The safety copy is taken before the config file is read; on a bad config the Catch
            ' puts it back.
            CreateSafePoint(False)

            Dim fstr As StreamReader
            Dim fDetails(4) As String
            fstr = File.OpenText(txtrestorepath.Text & "\DVbakconf.dvf")
            fDetails(0) = fstr.ReadLine
            fDetails(1) = fstr.ReadLine
            fDetails(2) = fstr.ReadLine
            fDetails(3) = fstr.ReadLine
            fstr.Close()

            lblfiledescription.Text = IIf(fDetails(0) = "1", "Restoring from Single file", "Restoring from multiple files")
            lblfilename.Text = fDetails(1)
            lbldatetime.Text = fDetails(2)

            Dim nosofParts As Integer = CInt(fDetails(0).Trim)
            Dim splitsize As Integer = CInt(fDetails(3))
            ' The progress bar maximum is part size times part count; for example 3 parts of 1000
            ' give 3000. CLng widens the value before the multiply so a large product does not
            ' overflow Integer.
            IntPgbarMax = CLng(splitsize) * nosofParts
            Dim BackupName As String
            Dim i As Integer
            Dim ername As String


            BackupName = IIf(InStr(".gbk", fDetails(1).ToLower) <> 0, fDetails(1).Substring(0, fDetails(1).LastIndexOf(".")), fDetails(1))
            Debug.WriteLine(BackupName)

            Application.DoEvents()



            ' The first part keeps the exact name written in the config; each later part reuses
            ' the same split size.
            fRestore.BackupFiles.Add(New Firebird.Services.FbBackupFile(TargetLocation & "\" & fDetails(1), splitsize))
            If nosofParts > 1 Then
                For i = 1 To nosofParts - 1
                    ' Later part names drop the last four characters (".gbk") and append the part
                    ' index, so "Data.gbk" with 3 parts adds "Data1.gbk" and "Data2.gbk".
                    ername = TargetLocation & "\" & fDetails(1).Substring(0, fDetails(1).Length - 4) & i.ToString & ".gbk"
                    fRestore.BackupFiles.Add(New Firebird.Services.FbBackupFile(ername, splitsize))
                Next
            End If

            fRestore.ConnectionString = ConnStr.ToString
            ' Replace lets the restore overwrite a database file at the target path, and the page
            ' size is fixed at 8192 bytes for the rebuilt database.
            fRestore.Options = FbRestoreFlags.Replace
            fRestore.Verbose = True
            fRestore.PageSize = 8192
            lblmessage.Text = "Restoring data. This may take longer depending on the size of documents repository"
            fRestore.Execute()

            lblmessage.Text = "Restore completed successfully"

            ' A restored database that fails the test in CreateSafePoint overrides the success
            ' message shown just above.
            If CreateSafePoint(True) = False Then lblmessage.Text = "Restore failed due to errors "
        Catch ex As Exception
            ' Err.Number 5 is taken as a user abort; every other error is reported as a failure.
            ' On either path the safety copy Restorepoint.111 is put back as the database.
            RevertSafePoint()
            Select Case Err.Number
                Case 5
                    MessageBox.Show("Backup aborted by user", Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    lblmessage.Text = "Backup aborted by user"
                    CmdCancel.Enabled = True

                Case Else
                    MessageBox.Show(ex.Message & "  " & Err.Number, "BackupNow")
                    lblmessage.Text = "Restore failed due to errors "
            End Select
            Exit Sub

        Finally
            If fRestore.State = FbServiceState.Open Then fRestore.BackupFiles.Remove(fRestore.BackupFiles)
            ' Both the success and failure paths end with the button reading Close and the status
            ' image hidden.
            CmdCancel.Text = "&Close"
            PicStatusImage.Visible = False
            CmdCancel.Focus()
        End Try

    End Sub

 
    ''' <summary>
    ''' Deletes the folder and its contents. Each top-level file, and the folder itself, is first
    ''' reset to Normal attributes, because read-only files make Directory.Delete throw. Files in
    ''' subfolders keep their attributes. A missing folder is a no-op.
    ''' </summary>
    Private Sub CleanDirectory(ByVal strpath As String)
        Try
            If Directory.Exists(strpath) = False Then Exit Sub
            Dim mDir As New DirectoryInfo(strpath)
            Dim AllFiles() As FileInfo = mDir.GetFiles
            For Each mFile As FileInfo In AllFiles
                mFile.Attributes = FileAttributes.Normal
            Next
            mDir.Attributes = FileAttributes.Normal
            Directory.Delete(strpath, True)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "clean Directory", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Runs on thbackup. Copies the config and every .gbk part from the disc set into TmpDir,
    ''' asking for disc swaps as needed, then restores from those local copies.
    ''' </summary>
    Private Sub RestorefromCDDVD()


        Dim tdir As New DirectoryInfo(TmpDir)
        Dim mfiles As Collection = New Collection

        Dim AllFiles() As FileInfo
        Dim dFiles As FileInfo
        ' The first three characters of the drive entry give the root, for example "E:\", and the
        ' chosen backup folder is appended, giving "E:\Set1\".
        Dim restorePointPath As String = cmbdrivelist.Text.Substring(0, 3).Trim & cmbRestorepoint.Text & "\"
        Try

            CmdCancel.Text = "&Cancel"
            CreateSafePoint(False)
            lblmessage.Text = "Preparing data to restore"

            ' TmpDir is emptied and recreated so the .gbk scan further down finds only the parts
            ' copied for this restore.
            CleanDirectory(TmpDir)
            If Directory.Exists(TmpDir) = False Then Directory.CreateDirectory(TmpDir)

            ' The config file is present only on the first disc of a set, so its absence means the
            ' wrong disc is loaded; the safety copy is put back before leaving.
            If File.Exists(restorePointPath & "DVbakconf.dvf") = False Then
                MessageBox.Show("Please insert the first disk in the backup set", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                RevertSafePoint()
                Exit Sub
            End If

            File.Copy(restorePointPath & "DVbakconf.dvf", TmpDir & "\" & "DVbakconf.dvf", True)
            Dim mReader As StreamReader
            Dim Parts As Integer
            Dim erName As String
            Dim backupDate As String
            Dim splitsize As Integer
            mReader = File.OpenText(TmpDir & "\DVbakconf.dvf")
            Parts = CInt(mReader.ReadLine)
            erName = mReader.ReadLine
            backupDate = mReader.ReadLine
            splitsize = CInt(mReader.ReadLine)
            mReader.Close()
            If File.Exists(restorePointPath & erName) Then
                File.Copy(restorePointPath & erName, TmpDir & "\" & erName, True)
            End If
            ' The first part has already been copied, so the loop below handles only the numbered
            ' parts 1 to Parts-1.
            Parts -= 1
            Dim x As Integer
            For x = 1 To Parts
                ' Builds the numbered name from the base name, for example "Data.gbk" becomes
                ' "Data1.gbk" when x is 1. Once the part is copied, the digit is cut off again to
                ' get back "Data.gbk" for the next pass.
                erName = erName.Substring(0, erName.LastIndexOf(".")) & x.ToString & ".gbk"
                If File.Exists(restorePointPath & erName) Then
                    File.Copy(restorePointPath & erName, TmpDir & "\" & erName, True)
                    erName = erName.Substring(0, erName.LastIndexOf(".") - 1) & ".gbk"
                Else
                    ' When a part is missing, the disc is ejected and reloaded after the prompt,
                    ' and the loop spins until the drive reports ready.
                    MagicCD.EjectMedium()
                    MessageBox.Show("Please insert the next disk in the backup set", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    MagicCD.LoadMedium()
                    While MagicCD.TestUnitReady() = False
                    End While
                    erName = erName.Substring(0, erName.LastIndexOf(".") - 1) & ".gbk"
                    ' Lowering x makes the For loop retry the same part number on the newly
                    ' inserted disc.
                    x -= 1
                End If
            Next


            ' Every .gbk file in TmpDir becomes a backup file entry, using the file's own length
            ' as its size instead of the split size from the config.
            AllFiles = tdir.GetFiles
            For Each dFiles In AllFiles
                If dFiles.Name.EndsWith(".gbk") Then
                    mfiles.Add((New Firebird.Services.FbBackupFile(dFiles.FullName, CInt(dFiles.Length))), Nothing, Nothing)
                End If


            Next
            lblmessage.Text = "Restoring data.This may take longer depending on size of the documents repository."

            fRestore.ConnectionString = ConnStr.ToString
            fRestore.Verbose = True
            fRestore.Options = FbRestoreFlags.Replace
            fRestore.PageSize = 8192
            fRestore.BackupFiles.AddRange(mfiles)
            fRestore.Execute()


            lblmessage.Text = "Restore completed successfully"
            If CreateSafePoint(True) = False Then lblmessage.Text = "Restore failed due to errors "
            ' Exit Sub inside Try still runs the Finally block, so the temporary copies are
            ' deleted on success as well.
            Exit Sub
        Catch ex As Exception
            RevertSafePoint()
            Select Case Err.Number
                Case 5
                    MessageBox.Show("Restore aborted by user", Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    lblmessage.Text = "Restore aborted by user"
                    CmdCancel.Enabled = True

                Case Else
                    MessageBox.Show(ex.Message & "  " & Err.Number, "Restore from cd/dvd")
                    lblmessage.Text = "Restore failed due to errors "
            End Select
            Exit Sub


        Finally
            dFiles = Nothing
            AllFiles = Nothing
            mfiles = Nothing
            tdir = Nothing
            ' The temporary folder is cleared whether the restore succeeded, failed or was
            ' aborted.
            CleanDirectory(TmpDir)
            CmdCancel.Text = "&Close"
            PicStatusImage.Visible = False
        End Try



    End Sub

    ''' <summary>
    ''' Stores the scheduled backup settings as one comma-joined registry value, for example
    ''' "Backup,D:\Saves,True,2". The last field is the index of the chosen file size, not a byte
    ''' count.
    ''' </summary>
    Private Sub SetBackupParams()
        Dim filename As String
        Dim Location As String
        Dim IsSplit As String
        Dim filesize As String
        Dim sparams As String

        filename = txtFilename.Text
        Location = txtLocation.Text
        IsSplit = ChkSplit.Checked.ToString
        filesize = CStr(cmbfilesize.SelectedIndex)
        sparams = filename & "," & Location & "," & IsSplit & "," & filesize
        ' CreateSubKey creates the program key if it is missing, so the OpenSubKey call on the
        ' next line does not return Nothing.
        Registry.CurrentUser.CreateSubKey("Software\IXTETOR").CreateSubKey("SchSetting")
        Registry.CurrentUser.OpenSubKey("Software\IXTETOR", True).SetValue("SchSetting", sparams)

    End Sub
    ''' <summary>
    ''' Steps the wizard back one tab. The progress tab (3) returns to the schedule tab or the
    ''' restore tab, depending on which path is checked. The restore tab returns to the first tab.
    ''' Any other tab leaves the buttons untouched.
    ''' </summary>
    Private Sub MoveBackTab()
        Select Case TBbackup.SelectedIndex
            Case 1

                cmdNext.Text = "&Next >>"
                TBbackup.SelectedIndex = 0
                optBackup.Focus()
            Case 2
                TBbackup.SelectedIndex = 1
                txtFilename.Focus()
                cmdNext.Text = "&Next >>"

            Case 3
                If optBackup.Checked = True Then
                    TBbackup.SelectedIndex = 2
                    optbackupnow.Focus()
                End If
                If optRestore.Checked = True Then
                    TBbackup.SelectedIndex = 4
                    OptFileRestore.Focus()
                End If

            Case 4
                TBbackup.SelectedIndex = 0
                cmdNext.Text = "&Next >>"
                optRestore.Focus()
            Case Else
                Exit Sub

        End Select
        If TBbackup.SelectedIndex = 0 Then
            cmdback.Enabled = False

        Else
            cmdback.Enabled = True
        End If
        If TBbackup.SelectedIndex > 4 Then
            cmdNext.Enabled = False
        Else
            cmdNext.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Switches between the local-folder panel and the CD/DVD panel. UCase makes the match ignore
    ''' case, and any other value changes nothing. The CD/DVD path starts straight from tab 1, which
    ''' is why Next reads Start.
    ''' </summary>
    Private Sub selectLocation(ByVal strloc As String)

        Select Case UCase(strloc)
            Case "LOCAL"
                Panel5.Visible = False
                Panel4.Visible = True
                cmdNext.Text = "&Next >>"
            Case "CDDVD"
                Panel4.Visible = False
                Panel5.Visible = True
                cmdNext.Text = "&Start"
                Application.DoEvents()
        End Select

    End Sub

    ''' <summary>
    ''' The size list is usable only when splitting is ticked, since the size applies only to split
    ''' backups.
    ''' </summary>
    Private Sub ChkSplit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkSplit.CheckedChanged
        If ChkSplit.Checked = True Then
            cmbfilesize.Enabled = True
        Else
            cmbfilesize.Enabled = False
        End If
    End Sub

    Private Sub ChkSplit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If ChkSplit.Checked = True Then
            cmbfilesize.Enabled = True
        Else
            cmbfilesize.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a local backup folder. A path equal to an entry in rmDrives is refused so
    ''' that disc drives are reached only through the CD/DVD option. An empty selection leaves the
    ''' current location unchanged.
    ''' </summary>
    Private Sub cmdbrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdbrowse.Click

        Dim mdialog As New FolderBrowserDialog
        Dim intctr As Byte

        Try
            mdialog.ShowNewFolderButton = True
            mdialog.Description = "Select a location:"
            mdialog.ShowDialog()
            If mdialog.SelectedPath.Length = 0 Then Exit Sub
            For intctr = 0 To rmDrives.Length - 1
                If mdialog.SelectedPath = rmDrives(intctr) Then
                    MessageBox.Show("The selected location is a CD/DVD drive." & Chr(13) & "Please select CD/DVD media option to backup directly to a CD/DVD media.", Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            Next
            txtLocation.Text = mdialog.SelectedPath


        Catch ex As Exception
            MessageBox.Show(ex.Message, Title)
            Exit Sub

        End Try

    End Sub


End Class
