' Checks free disk space through WMI win32_logicaldisk queries (FreeSpace and DriveType) before a
' backup or restore, and also caps the backup filename length. chkDriveSpace compares the size of
' docsdb.fdb under DBPath with a target drive. For a non-local backup it instead picks a temporary
' folder, trying the temp drive and then other local disks. restoreCheck reads the backup size
' from a config file in the restore folder, checks the database drive, and for a non-local restore
' also picks a temporary folder. Both methods set TmpDir only on a success result, so callers
' should read it only after True or 0.
Imports System.IO

Partial Public Class frmbackupWoz
    Inherits System.Windows.Forms.Form

    Enum CDType
        UNKNOWN = 0
        dcCDR = 1
        dcCDRW = 3
        dcDDCDR = 4
        dcDDCDRW = 5
        dcDVDRAM = 6
        dcDVDR = 7
        dcDVDRW = 8
        dcDVDPR = 8
        dcDVDPRW = 9
    End Enum

    Private Sub txtFilename_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilename.TextChanged
        ' Assigning the truncated text raises TextChanged again, but the length is then exactly
        ' 50, so the warning does not repeat.
        If txtFilename.Text.Length > 50 Then
            MessageBox.Show("Characters limit exceeded.", "Melranex Office Edition - Filename Length Limit", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtFilename.Text = txtFilename.Text.Substring(0, 50)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when enough space exists. For a local backup, the drive is the first two
    ''' characters of txtLocation, so "D:\Backups" checks device "D:".
    ''' </summary>
    Public Function chkDriveSpace(ByVal LocalBackup As Boolean) As Boolean
        Dim dbSize As Double
        Dim disk As Object
        Dim backupDrive As String
        If LocalBackup = True Then
            backupDrive = txtLocation.Text.Substring(0, 2)
            dbSize = FileLen(DBPath & "\DV Docs\docsdb.fdb")

            disk = New System.Management.ManagementObject("win32_logicaldisk.deviceid='" & backupDrive & "'")
            disk.Get()
            Dim space As ULong = disk("FreeSpace")
            ' FreeSpace arrives as ULong and is converted through its string form to Long. The
            ' comparison is strict, so free space equal to the file size returns False. For
            ' example, 5,000,000,000 free against a 1,200,000,000-byte file gives True.
            If CLng(space.ToString) > dbSize Then
                Return True
            Else
                Return False
            End If
        Else


            Dim filelen As Double
            Dim tempDrive As String
            Dim drives As String()
            Dim driveType As String
            ' The temp drive is tried first. On success, TmpDir becomes the temp path plus the
            ' text of a Rnd() fraction, used as a folder name.
            tempDrive = Path.GetTempPath.Substring(0, 2)
            filelen = Microsoft.VisualBasic.FileLen(DBPath & "\DV Docs\docsdb.fdb")
            drives = IO.Directory.GetLogicalDrives
            disk = New System.Management.ManagementObject("win32_logicaldisk.deviceid='" & tempDrive & "'")
            disk.Get()
            Dim freespace As ULong = disk("FreeSpace")
            If CLng(freespace.ToString) > filelen Then
                TmpDir = Path.GetTempPath & Rnd()
                Return True
            End If
            ' Otherwise every other logical drive is scanned, skipping the temp drive already
            ' checked. Only drives whose DriveType equals LocalDisk count, and the first with
            ' enough space wins; for example, root "E:\" gives device "E:" and a TmpDir like
            ' "E:\0.53".
            For x As Integer = 0 To drives.Length - 1
                If drives(x).Substring(0, 2) <> tempDrive Then
                    disk = New System.Management.ManagementObject("win32_logicaldisk.deviceid='" & drives(x).Substring(0, 2) & "'")
                    disk.Get()
                    driveType = disk("DriveType").ToString
                    If CDbl(driveType) = LocalDisk Then
                        Dim spac As ULong = disk("FreeSpace")
                        If CLng(spac.ToString) > filelen Then
                            TmpDir = drives(x).Substring(0, 2) & "\" & Rnd()
                            Return True
                        End If
                    End If
                End If
            Next

            ' TmpDir is left unchanged when no drive qualifies.
            Return False
        End If
    End Function


    ''' <summary>
    ''' Returns 0 when space is sufficient and 1 when the database drive is too small. The non-local
    ''' branch can also return 2 when no temporary location fits.
    ''' </summary>
    Public Function restoreCheck(ByVal LocalRestore As Boolean) As Short
        If LocalRestore = True Then
            Dim dbdrive As String
            Dim backupSize As Long
            Dim disk As Object
            Dim reader As System.IO.StreamReader
            Dim confinfo(5) As String

            dbdrive = DBPath.Substring(0, 2)
            ' Only the fifth line (index 4) of the config file is used. It is implicitly converted
            ' to Long, so a missing or non-numeric line throws.
            reader = File.OpenText(txtrestorepath.Text & "\DVbakconf.dvf")
            confinfo(0) = reader.ReadLine
            confinfo(1) = reader.ReadLine
            confinfo(2) = reader.ReadLine
            confinfo(3) = reader.ReadLine
            confinfo(4) = reader.ReadLine
            reader.Close()

            backupSize = confinfo(4)
            disk = New System.Management.ManagementObject("win32_logicaldisk.deviceid='" & dbdrive & "'")
            disk.Get()
            Dim space As ULong = disk("FreeSpace")
            If CLng(space.ToString) > backupSize Then
                Return 0
            Else
                Return 1
            End If
        Else
            Dim backupSize As Long
            Dim tempDrive As String
            Dim dbdrive As String
            Dim drives As String()
            Dim driveType As String
            Dim disk As Object
            Dim restPath As String
            Dim reader As System.IO.StreamReader
            Dim confinfo(4) As String

            ' The first three characters of the combo text are trimmed, so an item like "F:\
            ' (Removable)" yields "F:\" followed by the restore point name.
            restPath = cmbdrivelist.Text.Substring(0, 3).Trim & cmbRestorepoint.Text & "\"
            dbdrive = DBPath.Substring(0, 2)

            reader = File.OpenText(restPath & "\DVbakconf.dvf")
            confinfo(0) = reader.ReadLine
            confinfo(1) = reader.ReadLine
            confinfo(2) = reader.ReadLine
            confinfo(3) = reader.ReadLine
            confinfo(4) = reader.ReadLine
            reader.Close()

            backupSize = confinfo(4)

            disk = New System.Management.ManagementObject("win32_logicaldisk.deviceid='" & dbdrive & "'")
            disk.Get()
            Dim dbfreespace As ULong = disk("FreeSpace")

            ' This branch fails only on strictly less space, so an exact match passes here, unlike
            ' the local branch.
            If CLng(dbfreespace.ToString) < backupSize Then
                Return 1
            End If

            tempDrive = Path.GetTempPath.Substring(0, 2)
            drives = IO.Directory.GetLogicalDrives
            disk = New System.Management.ManagementObject("win32_logicaldisk.deviceid='" & tempDrive & "'")
            disk.Get()
            ' When the temp drive is also the database drive, it must fit both the temporary copy
            ' and the restored data. It therefore needs more than twice backupSize; a 2 GB backup
            ' needs over 4 GB free.
            If StrComp(dbdrive, tempDrive) = 0 Then
                Dim freespace As ULong = disk("FreeSpace")
                If CLng(freespace.ToString) > 2 * backupSize Then
                    TmpDir = Path.GetTempPath & Rnd()
                    Return 0
                End If
            Else
                Dim freespace As ULong = disk("FreeSpace")
                If CLng(freespace.ToString) > backupSize Then
                    TmpDir = Path.GetTempPath & Rnd()
                    Return 0
                End If
            End If
            ' This scan mirrors chkDriveSpace but applies the doubling rule to whichever local
            ' disk is the database drive.
            For x As Integer = 0 To drives.Length - 1
                If drives(x).Substring(0, 2) <> tempDrive Then
                    disk = New System.Management.ManagementObject("win32_logicaldisk.deviceid='" & drives(x).Substring(0, 2) & "'")
                    disk.Get()
                    driveType = disk("DriveType").ToString
                    If CDbl(driveType) = LocalDisk Then
                        If StrComp(dbdrive, drives(x).Substring(0, 2)) = 0 Then
                            Dim freespace As ULong = disk("FreeSpace")
                            If CLng(freespace.ToString) > 2 * backupSize Then
                                TmpDir = drives(x).Substring(0, 2) & "\" & Rnd()
                                Return 0
                            End If
                        Else
                            Dim freespace As ULong = disk("FreeSpace")
                            If CLng(freespace.ToString) > backupSize Then
                                TmpDir = drives(x).Substring(0, 2) & "\" & Rnd()
                                Return 0
                            End If
                        End If
                    End If
                End If
            Next
            Return 2
        End If
    End Function

    ''' <summary>
    ''' Sums the lengths of files directly inside dirpath only, without recursing into subfolders.
    ''' An empty folder gives 0, and a missing folder makes GetFiles throw.
    ''' </summary>
    Public Function dirSize(ByVal dirpath As String) As Long
        Dim DirInfo As New System.IO.DirectoryInfo(dirpath)
        Dim FilInfo As System.IO.FileInfo
        Dim retSize As Long
        retSize = 0
        For Each FilInfo In DirInfo.GetFiles()
            retSize += FilInfo.Length
        Next
        Return retSize
    End Function

End Class
