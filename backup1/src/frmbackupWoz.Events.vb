' Handles the user-interface events of a wizard form that backs data up to a folder or a CD/DVD
' and restores it again. Radio buttons and combo boxes show or hide panels, move between tabs
' through MovenextTab and MoveBackTab, and start or stop Timer1, which polls the selected burner
' and keeps the media label, erase option and speed list current. Burning runs on the thbackup
' thread. MagicCD's OnWriteDone and OnEraseDone events link disc changes, optional erasing and the
' next StartCdburning run until FilesBurnedonDisk reaches TotalFilestoBurn. Both closing paths
' delete or abort work, then check the MainAPP registry flag, start a program from the startup
' folder if the flag is "1", and reset the flag.
Imports System.Data.OleDb
Imports Microsoft.Win32
Partial Public Class frmbackupWoz
    Inherits System.Windows.Forms.Form

#Region "Location Radio Button Checked Changed"


    ''' <summary>
    ''' Both the CheckedChanged and Click handlers of each location button do the same work, so
    ''' selectLocation can run more than once for a single choice and has to cope with repeated
    ''' calls. Choosing local stops the media polling.
    ''' </summary>
    Private Sub OptLocal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptLocal.CheckedChanged
        selectLocation("local")
        Timer1.Enabled = False
    End Sub

    Private Sub OptLocal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptLocal.Click
        selectLocation("local")
        Timer1.Enabled = False
    End Sub

    ''' <summary>
    ''' Choosing CD/DVD starts Timer1. Its Elapsed handler updates lblmedia, chkerasecd and cbSpeed
    ''' to match the drive's current state.
    ''' </summary>
    Private Sub OptCDDVD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptCDDVD.Click
        selectLocation("cddvd")
        Timer1.Enabled = True
    End Sub

    Private Sub OptCDDVD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptCDDVD.CheckedChanged
        selectLocation("cddvd")
        Timer1.Enabled = True
    End Sub

#End Region

    ''' <summary>
    ''' The indexes must follow the order of cmbschedule's items: 0 shows no extra panel, 1 shows
    ''' weekly, 2 shows monthly and 3 shows once. Each case hides the other panels, so at most one
    ''' is visible. An index of -1 matches no case and leaves the panels unchanged.
    ''' </summary>
    Private Sub cmbschedule_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbschedule.SelectedIndexChanged
        Try
            Select Case cmbschedule.SelectedIndex
                Case 0   'Daily
                    pnlWeekly.Visible = False
                    pnlMonthly.Visible = False
                    pnlOnce.Visible = False
                Case 1   'Weekly
                    pnlWeekly.Visible = True
                    pnlOnce.Visible = False
                    pnlMonthly.Visible = False
                Case 2   'Monthly
                    pnlMonthly.Visible = True
                    pnlOnce.Visible = False
                    pnlWeekly.Visible = False
                Case 3   'one time only
                    pnlOnce.Visible = True
                    pnlWeekly.Visible = False
                    pnlMonthly.Visible = False
            End Select
        Catch objexcep As Exception
            MessageBox.Show(objexcep.Message)
        End Try

    End Sub

    ''' <summary>
    ''' This runs only for optbackupnow's event, but it also tests optSchedule, so clearing
    ''' optbackupnow applies the schedule layout. The button reads "&amp;Start" only when tab index
    ''' 2 is showing. "&amp;Schedule" is set on every tab.
    ''' </summary>
    Private Sub optbackupnow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optbackupnow.CheckedChanged
        If optbackupnow.Checked Then
            pnlOnce.Enabled = False
            pnlWeekly.Enabled = False
            pnlMonthly.Enabled = False
            cmbschedule.Enabled = False
            If TBbackup.SelectedIndex = 2 Then
                cmdNext.Text = "&Start"
            End If
            dtstarttime.Enabled = False

        ElseIf optSchedule.Checked Then
            pnlOnce.Enabled = True
            pnlWeekly.Enabled = True
            pnlMonthly.Enabled = True
            cmbschedule.Enabled = True
            cmdNext.Text = "&Schedule"
            dtstarttime.Enabled = True
        End If
    End Sub

    Private Sub cmdback_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdback.Click

        MoveBackTab()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        MovenextTab()
    End Sub

    ''' <summary>
    ''' The button's caption decides what it does. "&amp;Cancel" means a burn is in progress: the
    ''' thread is aborted, the medium is unlocked and the caption changes to "&amp;Close". Any other
    ''' caption closes the connection, handles the MainAPP flag and exits.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        Try
            If CmdCancel.Text = "&Cancel" Then
                ' Hiding the control box removes the window's own close button while the abort is
                ' in progress.
                ControlBox = False
                thbackup.Abort()
                CmdCancel.Text = "&Close"
                lblmessage.Text = "Backup process is being aborted ..."
                If Not IsNothing(MagicCD) Then
                    MagicCD.UnlockMedium()
                End If
                PicStatusImage.Visible = False
                ' Until the worker thread has reached Aborted, Close stays disabled so the form
                ' cannot exit while the thread is still running.
                If thbackup.ThreadState <> Threading.ThreadState.Aborted Then
                    CmdCancel.Enabled = False
                End If

                ' Returning here keeps the form open after the abort. The next click finds the
                ' "&Close" caption and takes the exit path below.
                Return
            End If
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            ' OpenSubKey returns Nothing when the key does not exist, so the GetValue call then
            ' throws. The Catch block creates the key, sets MainAPP to 0 and still exits.
            Dim apprunning As String = Registry.CurrentUser.OpenSubKey("Software\IXTETOR", True).GetValue("MainAPP")
            If apprunning = "1" Then
                Shell(Application.StartupPath & "\dhe.exe", AppWinStyle.NormalFocus)
            Registry.CurrentUser.OpenSubKey("Software\IXTETOR", True).SetValue("MainAPP", 0)

            End If
            Application.Exit()

        Catch ex As Exception
            Registry.CurrentUser.CreateSubKey("Software\IXTETOR").SetValue("MainAPP", 0)
            Application.Exit()
        End Try
    End Sub

    ''' <summary>
    ''' Adds each CD drive to both drive combo boxes as "root [device name]" and saves its root in
    ''' rmDrives. Exceptions are ignored, so a failure partway through leaves a partial list. For
    ''' example, with drives C:\, D:\ and E:\ where D and E are CD drives, D:\ gets index 0 and
    ''' DeviceName(0), and E:\ gets index 1 and DeviceName(1). The later SelectDevice calls depend
    ''' on this match between a combo index and a device index.
    ''' </summary>
    Private Sub CheckDrives()
        Dim lDrives() As String
        Dim lDrive As String
        Dim uDrive As Integer
        Dim cnt As Int16
        Try
            lDrives = System.IO.Directory.GetLogicalDrives()
            For Each lDrive In lDrives
                ' Only CD drives are listed. cnt counts only those drives, so the nth such
                ' drive is paired with MagicCD.DeviceName(n) and rmDrives(n). This assumes both
                ' sources list the drives in the same order.
                uDrive = GetDriveType(lDrive)
                Select Case uDrive
                    Case CD
                        cmbdrivelist.Items.Add(lDrive & " [" & MagicCD.DeviceName(cnt) & "]")
                        CmbDevicelist.Items.Add(lDrive & " [" & MagicCD.DeviceName(cnt) & "]")
                        rmDrives(cnt) = lDrive
                        cnt = cnt + 1

                End Select

            Next

        Catch ex As Exception
        End Try

    End Sub

    Private Sub frmbackupWoz_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Gives the tab pages one fixed background colour.
            TBRunBackup.BackColor = Color.FromArgb(212, 208, 200)
            TBMain.BackColor = Color.FromArgb(212, 208, 200)
            LOCALCD.BackColor = Color.FromArgb(212, 208, 200)
            TBRunBackup.BackColor = Color.FromArgb(212, 208, 200)
            tbschedule.BackColor = Color.FromArgb(212, 208, 200)
            TbRestore.BackColor = Color.FromArgb(212, 208, 200)
            lblfilename.AutoSize = True
            lblfilename1.AutoSize = True
            ' The burner control is authorised before CheckDrives reads its device names.
            MagicCD.AuthorizationName = "Contoso Ltd"
            MagicCD.AuthorizationKey = "YOUR_AUTHORIZATION_KEY"
            cmdback.Enabled = False
            CmbDevicelist.Items.Clear()
            cmbdrivelist.Items.Clear()
            CheckDrives()
            ' These are the settings for an embedded database file inside the DV Docs folder under
            ' DBPath.
            ConnStr.Database = DBPath & "\DV Docs\docsdb.fdb"
            ConnStr.UserID = "SYSDBA"
            ConnStr.Password = "YOUR_DB_PASSWORD"
            ConnStr.ServerType = FirebirdSql.Data.Firebird.FbServerType.Embedded
            ConnStr.Dialect = 3

            ' When the form is opened for a scheduled run, the wizard moves forward one tab at
            ' once.
            If flagSchedule Then

                MovenextTab()

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Form Load", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' The checks run in order and each later one overwrites the label. A non-burner device
    ''' therefore overrides the media state, and an empty device list overrides everything. The
    ''' selected index is passed straight to SelectDevice, which relies on the ordering set up in
    ''' CheckDrives.
    ''' </summary>
    Private Sub CmbDevicelist_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbDevicelist.SelectedIndexChanged
        If CmbDevicelist.SelectedIndex >= 0 Then

            MagicCD.SelectDevice(CmbDevicelist.SelectedIndex)
        End If

        If MagicCD.TestUnitReady() Then
            If MagicCD.Writeable = True Then
                lblmedia.Text = "Ready to write"
                lblmedia.ForeColor = Color.Green
            Else
                lblmedia.Text = "Media not writable"
                lblmedia.ForeColor = Color.Red
            End If
        Else
            lblmedia.Text = "Media not inserted"
            lblmedia.ForeColor = Color.Red
        End If

        If Not (MagicCD.DeviceIsBurner) Then
            lblmedia.Text = "Device is not burner"
            lblmedia.ForeColor = Color.Red
        End If

        If (CmbDevicelist.Items.Count = 0) Then


            lblmedia.Text = "Device not available"
            lblmedia.ForeColor = Color.Red


        End If

    End Sub

    Private Sub chkerasecd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkerasecd.CheckedChanged
        ' Turning erase on also resets the erase type to the first entry.
        If chkerasecd.Checked = True Then
            cmberasetype.Enabled = True
            cmberasetype.SelectedIndex = 0
        ElseIf chkerasecd.Checked = False Then
            cmberasetype.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Lets the user choose a restore folder. The folder is accepted only if it contains
    ''' DVbakconf.dvf.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim FolDig As New FolderBrowserDialog

        Try
            FolDig.ShowNewFolderButton = False

            FolDig.Description = "Select a backup folder:"

            FolDig.ShowDialog()

            ' Length is used as a Boolean, so an empty path (for example after the dialog is
            ' cancelled) skips everything.
            If FolDig.SelectedPath.Length Then

                If System.IO.File.Exists(String.Concat(FolDig.SelectedPath, "\DVbakconf.dvf")) Then
                    txtrestorepath.Text = FolDig.SelectedPath

                    Dim inpFileReader As System.IO.StreamReader = System.IO.File.OpenText(txtrestorepath.Text & "\DVbakconf.dvf")
                    Dim info(4) As String
                    info(0) = inpFileReader.ReadLine()
                    info(1) = inpFileReader.ReadLine()
                    info(2) = inpFileReader.ReadLine()
                    info(3) = inpFileReader.ReadLine()
                    inpFileReader.Close()
                    lblfiledescription1.Text = "Restore Type: " & _
                                                            IIf(info(0) = "1", _
                                                            "Single file restore", _
                                                            "Multiple file restore")

                    lblfilename1.Text = "     File Name:  " & info(1)

                    lbldatetime1.Text = "Backup Date:  " & info(2)
                Else
                    MessageBox.Show("The selected folder does not contain Docsvault backup files." & vbCr & "Please select a folder you specified while taking a Docsvault backup.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Title)

        Finally

            FolDig.Dispose()

        End Try

    End Sub


    ''' <summary>
    ''' Runs each time Timer1 fires while CD/DVD is selected. If no device is listed, the handler
    ''' shows "Device not available" and stops. Otherwise a ready disc gets one of three states:
    ''' erasable (erase allowed), not writable, or writable but not erasable. A not-ready drive
    ''' clears the speed list. The non-burner check runs last and overrides the label.
    ''' </summary>
    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed

        If (CmbDevicelist.Items.Count = 0) Then


            lblmedia.Text = "Device not available"
            lblmedia.ForeColor = Color.Red

        End If


        If (CmbDevicelist.Items.Count = 0) Then

            Exit Sub

        End If

        If MagicCD.TestUnitReady Then

            If MagicCD.Erasable Then
                lblmedia.Text = "Ready to write"
                lblmedia.ForeColor = Color.Green
                chkerasecd.Enabled = True
            ElseIf MagicCD.Writeable = False Then
                lblmedia.Text = "Media not writable"
                lblmedia.ForeColor = Color.Red
                chkerasecd.Enabled = False
            Else
                lblmedia.Text = "Ready to write"
                lblmedia.ForeColor = Color.Green
                chkerasecd.Enabled = False
            End If
            ' SetCDSpeed returns early while cbSpeed has items, so the list is built only once per
            ' inserted disc.
            Call SetCDSpeed()
        Else

            ' Clearing the list here lets SetCDSpeed build it again the next time a disc is ready.
            cbSpeed.Items.Clear()
            cbSpeed.Refresh()
            lblmedia.Text = "Media not inserted"
            lblmedia.ForeColor = Color.Red
            chkerasecd.Enabled = False
        End If


        If Not (MagicCD.DeviceIsBurner) Then
            lblmedia.Text = "Device is not burner"
            lblmedia.ForeColor = Color.Red

        End If

    End Sub

    ''' <summary>
    ''' Builds the speed choices for the current disc, with "Max" first.
    ''' </summary>
    Private Sub SetCDSpeed()
        If CmbDevicelist.Items.Count < 1 Then
            Exit Sub
        End If

        If cbSpeed.Items.Count > 0 Then
            Exit Sub
        End If

        Dim Factor As Int16
        Dim dType As Int16 = MagicCD.DiscIs
        ' Speeds read back from the drive are divided by Factor before display. Factor is 7 when
        ' DiscIs is 4 or more and 1 otherwise.
        If dType >= 4 Then
            Factor = 7
        Else
            Factor = 1
        End If

        Dim i As Int16
        Dim Speed As Int16
        cbSpeed.Items.Clear()
        Dim Str As String
        Dim LastStr As String = "zzz"
        cbSpeed.Items.Add("Max")
        Dim MSpeed As Int16 = MagicCD.MaxWriteSpeed
        ' Counts down from the drive's maximum to 1. Each value is set as the requested speed, and
        ' the speed the drive reports back is read. An entry is added only when its text differs
        ' from the one before. For example, with Factor 1 and readbacks of 24, 24 and 16, the list
        ' is Max, "24 X ", "16 X ". With Factor 7, a readback of 52 shows "7 X " because Int(7.43)
        ' is 7.
        For i = MSpeed To 1 Step -1
            MagicCD.WriteSpeed = i
            Speed = MagicCD.WriteSpeed()
            Str = Int(Speed / Factor) & " X "
            If LastStr <> Str Then
                cbSpeed.Items.Add(Str)
                LastStr = Str
            End If
        Next
        ' The default selection is "Max" at index 0.
        cbSpeed.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Deletes the .DHE and .gbk files in the startup folder, then applies the same MainAPP
    ''' handling as the Close button. EndsWith is case-sensitive, so names in other cases are kept.
    ''' Any failure is shown, and the flag is reset to 0.
    ''' </summary>
    Private Sub frmbackupWoz_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try


            Dim _direInfo As New System.IO.DirectoryInfo(Application.StartupPath)
            Dim _files() As System.IO.FileInfo = _direInfo.GetFiles
            Dim _file As System.IO.FileInfo
            For Each _file In _files
                If _file.Name.EndsWith(".DHE") Then
                    Kill(_file.FullName)
                End If

                If _file.Name.EndsWith(".gbk") Then
                    Kill(_file.FullName)
                End If
            Next

            Dim apprunning As String = Registry.CurrentUser.OpenSubKey("Software\IXTETOR", True).GetValue("MainAPP")
            If apprunning = "1" Then
                Shell(Application.StartupPath & "\dhe.exe", AppWinStyle.NormalFocus)
                Registry.CurrentUser.OpenSubKey("Software\IXTETOR", True).SetValue("MainAPP", 0)

            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Closing")
            Registry.CurrentUser.CreateSubKey("Software\IXTETOR").SetValue("MainAPP", 0)
        End Try

    End Sub

    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Both restore-type handlers have the same body, so whichever button raises the event, the
    ''' visible panel follows the button that is now checked.
    ''' </summary>
    Private Sub OptFileRestore_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptFileRestore.CheckedChanged

        If OptFileRestore.Checked Then
            pnlFileRestore.Visible = True
            pnlCDRestore.Visible = False
        ElseIf OptRestoreCDDvd.Checked Then
            pnlFileRestore.Visible = False
            pnlCDRestore.Visible = True
        End If
    End Sub

    Private Sub OptRestoreCDDvd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptRestoreCDDvd.CheckedChanged
        If OptFileRestore.Checked Then
            pnlFileRestore.Visible = True
            pnlCDRestore.Visible = False
        ElseIf OptRestoreCDDvd.Checked Then
            pnlFileRestore.Visible = False
            pnlCDRestore.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when at least one top-level folder on the chosen drive contains
    ''' DVbakconf.dvf. Those folder names fill cmbRestorepoint, which stays disabled when none are
    ''' found.
    ''' </summary>
    Private Function LoadRestoreMedia() As Boolean
        ' The first three characters of the combo text are the root, such as "D:\", because of the
        ' format CheckDrives uses.
        Dim cutdrivename As String = Me.cmbdrivelist.Text.Substring(0, 3).Trim

        Dim fulldrivenm As New System.IO.DirectoryInfo(cutdrivename)
        ' GetDirectories runs outside the Try, so a drive with no medium throws to the caller. The
        ' Catch block in cmbdrivelist_SelectedIndexChanged then reports it and clears the fields.
        Dim bakfulldir() As System.IO.DirectoryInfo = fulldrivenm.GetDirectories

        Try
            LoadRestoreMedia = False

            cmbRestorepoint.Enabled = False
            cmbRestorepoint.Items.Clear()

            For Each bakFileMedia As System.IO.DirectoryInfo In bakfulldir

                If System.IO.File.Exists(String.Concat(bakFileMedia.FullName, "\DVbakconf.dvf")) Then
                    cmbRestorepoint.Items.Add(bakFileMedia.Name)
                End If
            Next
            If cmbRestorepoint.Items.Count = 0 Then
                MessageBox.Show("The inserted media does not contain any backup to restore.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            Else
                cmbRestorepoint.Enabled = True
            End If

            LoadRestoreMedia = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "LoadRestoreMedia", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    Private Sub cmbRestorepoint_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRestorepoint.SelectedIndexChanged
        ' Builds the path from the root, the folder name and the file. For example, "D:\" plus
        ' "Backup1" plus "\DVbakconf.dvf" gives "D:\Backup1\DVbakconf.dvf". The file is read in
        ' the same line layout as in Button1_Click.
        Dim bakinfofile As String = Me.cmbdrivelist.Text.Substring(0, 3).Trim & cmbRestorepoint.Text & "\DVbakconf.dvf"
        Try

            ' If the file is missing, the disc is treated as the wrong disc of a multi-disc set.
            If Not System.IO.File.Exists(bakinfofile) Then
                MessageBox.Show("Please insert the first disk in the backup set", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub

            End If

            Dim inpFileReader As System.IO.StreamReader = System.IO.File.OpenText(bakinfofile)
            Dim info(4) As String
            info(0) = inpFileReader.ReadLine()
            info(1) = inpFileReader.ReadLine()
            info(2) = inpFileReader.ReadLine()
            info(3) = inpFileReader.ReadLine()
            inpFileReader.Close()
            lblfiledescription.Text = "Restore Type:  " & _
                                                             IIf(info(0) = "1", _
                                                             "Single file restore", _
                                                             "Multiple file restore")

            lblfilename.Text = "File Name:     " & info(1)

            lbldatetime.Text = "Backup Date:  " & info(2)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "cmbrestorepoint", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub cmbdrivelist_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbdrivelist.SelectedIndexChanged
        Try


            ' The index is -1 when the list has been cleared or nothing is selected.
            If cmbdrivelist.SelectedIndex = -1 Then
                Exit Sub
            End If

            ' Selects the device with the same index, which relies on the pairing made in
            ' CheckDrives.
            MagicCD.SelectDevice(cmbdrivelist.SelectedIndex)

            If Not (LoadRestoreMedia()) Then
                cmbRestorepoint.Items.Clear()
                lblfiledescription.Text = ""
                lblfilename.Text = ""
                lbldatetime.Text = ""
            End If

        Catch ex As Exception

            ' Err.Number is set by the Visual Basic runtime from the caught exception. Code 57
            ' gets a prompt to insert the disk, and any other code shows the number and the
            ' message.
            Select Case Err.Number
                Case 57

                    MessageBox.Show("Please insert the backup disk in the selected drive", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case Else
                    MessageBox.Show(Err.Number.ToString & "  " & ex.Message, Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select

            'Clean the cmb restorepoints if no media is inserted
            cmbRestorepoint.Items.Clear()
            lblfiledescription.Text = ""
            lblfilename.Text = ""
            lbldatetime.Text = ""
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' After a failed write, MagicCD's ErrorNumber is turned into a message, the disc is ejected
    ''' and the button becomes "&amp;Close". After a successful write the disc is ejected. If files
    ''' remain, the user is asked for a new disc and the next burn thread starts. If every file has
    ''' been burned, the temporary folder is cleaned.
    ''' </summary>
    Private Sub MagicCD_OnWriteDone(ByVal sender As System.Object, ByVal e As AxMCDBURNERCONLib._DMCDBurnerEvents_OnWriteDoneEvent) Handles MagicCD.OnWriteDone

        Try
            If e.failed Then
                lblmessage.Text = ">>> Write Done..."
                Select Case MagicCD.ErrorNumber
                    Case 1
                        lblmessage.Text = "Data not prepared "
                    Case 2
                        lblmessage.Text = "Can't open file / file is in use by other program / No Permission"
                    Case 3
                        lblmessage.Text = "Can't create file / No Permission?"
                    Case 4
                        lblmessage.Text = "Aborted by user"
                    Case 0
                        lblmessage.Text = "Unknown Error!"
                    Case Else
                        lblmessage.Text = "Hardware Error : " & Str(MagicCD.ErrorNumber)
                End Select
                MagicCD.EjectMedium()
                CmdCancel.Text = "&Close"
                PicStatusImage.Visible = False
                Exit Sub
            Else

                MagicCD.EjectMedium()
                If FilesBurnedonDisk < TotalFilestoBurn Then
                    PicStatusImage.Image = customImage(6)

                    ' The loop repeats until the user presses OK or confirms the cancel. Declining
                    ' the confirmation asks for a disc again.
                    Do
                        Select Case MessageBox.Show("Please insert new empty disk to continue", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                            Case DialogResult.OK

                                MagicCD.LoadMedium()
                                Application.DoEvents()

                                ' Blocks until the drive reports the newly loaded disc as ready.
                                While Not (MagicCD.TestUnitReady())

                                End While
                                PicStatusImage.Image = customImage(1)
                                If chkerasecd.Checked Then
                                    ' A disc is treated as blank when every block is free or it
                                    ' has no sessions. A blank disc is burned at once. Any other
                                    ' disc is erased first, and MagicCD_OnEraseDone starts the
                                    ' burn when the erase finishes.
                                    If (MagicCD.TotalBlocksOnDisc = MagicCD.FreeBlocksOnDisc) Or (MagicCD.SessionsOnDisc = 0) Then

                                        ' Each disc gets a new thread, and thbackup is reassigned,
                                        ' so Cancel and the abort below act on the current burn.
                                        thbackup = New System.Threading.Thread(AddressOf StartCdburning)
                                        thbackup.Start()
                                    Else
                                        EraseMedia()
                                    End If
                                Else
                                    thbackup = New System.Threading.Thread(AddressOf StartCdburning)
                                    thbackup.Start()
                                End If
                                Exit Do
                            Case DialogResult.Cancel
                                If MessageBox.Show("This process cannot be resumed.  Are you sure you want to cancel?", Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                    thbackup.Abort()
                                    Exit Do
                                End If
                        End Select
                    Loop
                ElseIf FilesBurnedonDisk = TotalFilestoBurn Then

                    CmdCancel.Text = "&Close"
                    PicStatusImage.Visible = False
                    lblmessage.Text = "Burning completed successfully"
                    ' Only the equal count cleans TmpDir. A count above the total matches neither
                    ' branch.
                    CleanDirectory(TmpDir)
                End If
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "MagicCD_Onwritedone", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' This runs on every path, including after the new burn thread has started, so
            ' DeviceisBurning is false at that point.
            DeviceisBurning = False
        End Try

    End Sub

    Private Sub MagicCD_OnEraseDone(ByVal sender As System.Object, ByVal e As AxMCDBURNERCONLib._DMCDBurnerEvents_OnEraseDoneEvent) Handles MagicCD.OnEraseDone
        Try
            ' A failed erase ejects the disc, shows the control's error text and ends the run with
            ' the "&Close" caption.
            If e.failed Then
                MagicCD.EjectMedium()
                lblmessage.Text = MagicCD.ErrorString()
                CmdCancel.Text = "&Close"
                PicStatusImage.Visible = False
            Else
                lblmessage.Text = "Media erased successfully"
                ' This continues the burn that EraseMedia was called for from
                ' MagicCD_OnWriteDone.
                thbackup = New System.Threading.Thread(AddressOf StartCdburning)
                thbackup.Start()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Erase Done")

        End Try
    End Sub

    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub optBackup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optBackup.CheckedChanged
        ' This event also fires when optBackup is cleared, which is why the restore branch is
        ' here. DoEvents repaints the description and image at once.
        If optBackup.Checked Then
            lbldescription.Text = "Backup data to local or network location, supported CD/DVD media and other removable drives.  You may also schedule a backup to run at a later time"
            picmainstat.Image = customImage(0)
            Application.DoEvents()
        ElseIf optRestore.Checked Then
            lbldescription.Text = "Restore documents repository from a previous backup"
            picmainstat.Image = customImage(5)
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' This handler has no Handles clause. Unlike optBackup_CheckedChanged, it changes only the
    ''' description text and not the image.
    ''' </summary>
    Private Sub optRestore_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If optBackup.Checked Then
            lbldescription.Text = "Backup data to local or network location, supported CD/DVD media and other removable drives.  You may also schedule a backup to run at a later time"
        ElseIf optRestore.Checked Then
            lbldescription.Text = "Restore documents repository from a previous backup"
        End If

    End Sub


    Private Sub PicStatusImage_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    ''' <summary>
    ''' Setting Handled to True drops the typed character from the box. Every other key passes
    ''' through.
    ''' </summary>
    Private Sub txtFilename_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFilename.KeyPress
        Select Case Asc(e.KeyChar)
            Case 47, 92, 58, 63, 42, 60, 62, 34 '/ \ : ? * < > " 
                e.Handled = True
                Exit Sub
            Case Else

        End Select
        e.Handled = False
    End Sub



End Class
