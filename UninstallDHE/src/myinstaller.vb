Imports System
Imports System.IO
Imports System.Collections
Imports System.ComponentModel
Imports System.Configuration.Install
Imports Microsoft.Win32
Imports System.Management
''' <summary>
''' Installer run by installutil; it warns about FAT32 drives during install and clears add-in
''' settings on uninstall.
''' </summary>
<RunInstaller(True)> Public Class myinstaller
    Inherits System.Configuration.Install.Installer
    Dim DHETitle As String = "Melranex Home Edition"
    Public servername As String


    Private components As System.ComponentModel.IContainer

    Private Declare Ansi Function GetVolumeInformation Lib "kernel32.dll" Alias "GetVolumeInformationA" (ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As String, ByVal nVolumeNameSize As Short, ByRef lpVolumeSerialNumber As Integer, ByRef lpMaximumComponentLength As Integer, ByRef lpFileSystemFlags As Integer, ByVal lpFileSystemNameBuffer As String, ByVal nFileSystemNameSize As Integer) As Integer

    Public Sub New()
        MyBase.New()

        'This class is created by RunInstallerAttribute(true) attribute and
        'must call the InitializeComponent function to initialize the code.
        'It uses AssemblyInstaller object, which installs all assemblies
        'with installutil.exe utility.

        InitializeComponent()

    End Sub

    'Installer overrides dispose to clean up the component list.

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not (components) Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


    'Required by Installer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Public Overrides Sub Uninstall(ByVal stateSaver As IDictionary)

        Try

            ' A step that throws skips the steps after it; the error is shown.
            MyBase.Uninstall(stateSaver)

            ' OpenSubKey returns Nothing when the key is absent; a host without the add-in key is
            ' skipped.
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\word\Addins\Dheaddins.Connect", True)
                key?.SetValue("Description", "NA")
                key?.SetValue("LoadBehavior", "3")
            End Using

            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\excel\Addins\Dheaddins.Connect", True)
                key?.SetValue("Description", "NA")
                key?.SetValue("LoadBehavior", "3")
            End Using

            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\PowerPoint\Addins\Dheaddins.Connect", True)
                key?.SetValue("Description", "NA")
                key?.SetValue("LoadBehavior", "3")
            End Using

            ' A key that is already gone, as on a second uninstall, is no error.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\IXTETOR", False)


            Dim sendToPath As String
            sendToPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.SendTo)
            RemoveShortCutOnSendto(sendToPath)

            ' The Office cache files of the current user; a file or folder that is not there is
            ' skipped.
            Dim AppData As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
            For Each CacheFile As String In {"\Microsoft\Office\Excel10.pip", "\Microsoft\Excel\Excel10.xlb", "\Microsoft\Office\PowerP.pip", "\Microsoft\PowerPoint\Ppt10.pcb", "\Microsoft\Office\Word.pip", "\Microsoft\Templates\Normal.dot"}
                If System.IO.File.Exists(AppData & CacheFile) Then System.IO.File.Delete(AppData & CacheFile)
            Next


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, DHETitle)
        End Try
    End Sub

    Public Function RemoveShortCutOnSendto(ByVal TargetFolder As String) As Boolean

        Try
            ' The shortcut name comes from DHETitle, so renaming the title orphans shortcuts
            ' created under the old name.
            System.IO.File.Delete(TargetFolder & "\" & DHETitle & ".lnk")
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Overrides Sub Install(ByVal stateSaver As IDictionary)

        Try


            MyBase.Install(stateSaver)
            MsgBox("Setup start")


        Catch ex As Exception
        End Try

    End Sub
    Function FileSystemName(ByVal Drive As String) As String
        Dim ret As Integer 'Return code of the API Call
        Dim VolumeName As String ' Buffer for the volume name.
        Dim FSName As String ' Buffer for the file system name.
        Dim VolSN As Integer ' Volume Serial Number
        Dim FSFlags As Integer ' File System Flags
        Dim MaxComponentLength As Integer
        Dim FSStart As Short
        Dim TestDrive As String

        ' Make sure that the passed drive is appended with "\"
        TestDrive = Drive

        ' GetLogicalDrives already yields "C:\", which passes through unchanged. Only "C" or "C:"
        ' are extended.
        If Len(TestDrive) = 1 Then
            ' If the function was passed something like "C" then change it to "C:\"
            TestDrive = TestDrive & ":\"
        ElseIf Len(TestDrive) = 2 And Right(TestDrive, 1) = ":" Then
            ' If the function was passed something like "C:" then change it to "C:\"
            TestDrive = TestDrive & "\"
        End If

        ' Create buffers of the required sizes
        FSName = New String(vbNullChar, 255)
        VolumeName = New String(vbNullChar, 255)
        MaxComponentLength = 0
        FSFlags = 0
        ' The return code is not checked. If the call fails, for example on an empty drive, FSName
        ' stays all nulls and this function returns "".
        ret = GetVolumeInformation(TestDrive, VolumeName, 255, VolSN, _
                            MaxComponentLength, FSFlags, FSName, 255)
        ' Extract the name
        FSStart = InStr(FSName, vbNullChar)
        ' For "FAT32" followed by nulls, InStr gives 6 and Left keeps 5 characters. An all-null
        ' buffer gives 1, which yields "".
        If FSStart > 0 Then FSName = Left(FSName, FSStart - 1)
        ' Return the results
        FileSystemName = FSName
    End Function
    ''' <summary>
    ''' Exceptions are caught and shown, so a failed drive scan never stops the install.
    ''' </summary>
    Protected Overrides Sub OnBeforeInstall(ByVal savedState As IDictionary)
        Try
            MsgBox("BeforeInstall start")
            Dim allDrives() As System.String = _
                       System.IO.Directory.GetLogicalDrives()

            Dim drive As System.Collections.IEnumerator = _
                allDrives.GetEnumerator()
            Do While (drive.MoveNext())
                ' The loop stops at the first FAT32 drive, so the warning appears at most once.
                If (FileSystemName(drive.Current) = "FAT32") Then
                    MsgBox("One or more drives on your PC is formatted with FAT32 partition. Please note the maximum file size supported by a FAT32 partition is 4 GB. Since Melranex uses a single database file to store all your information,it is recommended to install Melranex on a drive with NTFS partition to avoid this limitation.", MsgBoxStyle.Information, DHETitle)
                    Exit Do
                End If
            Loop
            MsgBox("Before Install end")
           
        Catch ex As Exception
            MsgBox("exception arise")
        End Try

    End Sub

    Protected Overrides Sub OnAfterInstall(ByVal savedState As IDictionary)
        Try
            MsgBox("After Install start")

            Dim allDrives() As System.String = _
                                  System.IO.Directory.GetLogicalDrives()

            Dim drive As System.Collections.IEnumerator = _
                allDrives.GetEnumerator()

            Do While (drive.MoveNext())
                If (FileSystemName(drive.Current) = "FAT32") Then
                    MsgBox("One or more drives on your PC is formatted with FAT32 partition. Please note the maximum file size supported by a FAT32 partition is 4 GB. Since Melranex uses a single database file to store all your information,it is recommended to install Melranex on a drive with NTFS partition to avoid this limitation.", MsgBoxStyle.Information, DHETitle)

                    Exit Do
                ElseIf FileSystemName(drive.Current) = "NTFS" Then
                    MsgBox("NTFS")
                End If
            Loop
            MsgBox("After Install end")


        Catch ex As Exception
            MsgBox("exception arise")
        End Try

    End Sub

End Class
