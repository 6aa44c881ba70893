' Starts a backup wizard form, either interactively or in scheduled mode, and keeps the state its
' forms share: a Firebird connection, folder paths read from the registry, and images loaded from
' embedded resources. main first loads the images and turns on visual styles, then picks a mode
' from its command-line arguments. In scheduled mode it checks whether the database file can be
' renamed, fills the wizard from a saved comma-separated setting and runs it. OpenDBConnection
' only sets the connection string of the shared connection, so callers must open it themselves.
Imports System.Drawing
Imports Microsoft.Win32
Imports System.Data
Imports FirebirdSql.Data.Firebird
Imports System.Security.Cryptography
Imports System.Reflection
Imports System.IO

Module ModBackup
    Public flagSchedule As Boolean
    Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Int32
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Int32, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
    Public Const NUM_OF_IMAGES As Integer = 10
    ''' <summary>
    ''' Window message number that asks a window to close, for use with SendMessage.
    ''' </summary>
    Public Const WM_CLOSE = &H10S
    Public conn As New FbConnection
    ''' <summary>
    ''' These registry values are read once, when the module is first used, so later registry
    ''' changes are not seen until the program restarts.
    ''' </summary>
    Public DBPath As String = Registry.CurrentUser.OpenSubKey("Software\IXTETOR").GetValue("Apppath")
    Public backupLocation As String = Registry.CurrentUser.OpenSubKey("Software\IXTETOR").GetValue("BackupLocation")
    Public RestoreLocation As String = Registry.CurrentUser.OpenSubKey("Software\IXTETOR").GetValue("RestoreLocation")
    ''' <summary>
    ''' The upper bound is NUM_OF_IMAGES, so the array has 11 slots, and the loader fills indexes 0
    ''' to 9.
    ''' </summary>
    Public customImage(NUM_OF_IMAGES) As Image
    Public Title As String = "Docsvault Office Edition"
    ''' <summary>
    ''' Order matters: a file's position here is its index in customImage.
    ''' </summary>
    Friend ImageFileName() As String = {"BackUp.png", "CD.gif", "CDRestore.gif", "File.gif", "FileRestore.gif", "Restore.png", "CD.png", "CDRestore.png", "File.png", "FileRestore.png"}
    Friend Sub LoadCustomImages()
        Dim BitmapStream As Stream
        Dim CurAssm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()

        Try
            For i As Integer = 0 To NUM_OF_IMAGES - 1
                ' Index 1, for example, gives the resource name "backup1.CD.gif".
                BitmapStream = CurAssm.GetManifestResourceStream("backup1." + ImageFileName(i))
                ' A missing resource leaves that slot as Nothing.
                If BitmapStream IsNot Nothing Then
                    ' A copy, so that the image does not need its stream once the stream is closed.
                    customImage(i) = New Bitmap(image.FromStream(BitmapStream))
                End If
            Next
            If BitmapStream IsNot Nothing Then BitmapStream.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "LoadImages")
        End Try


    End Sub
    ''' <summary>
    ''' Builds only the connection string and returns no value; an empty argument falls back to the
    ''' default database file under DBPath.
    ''' </summary>
    Function OpenDBConnection(Optional ByVal strdblocation As String = "")
        Dim conStr As New FbConnectionStringBuilder
        Try
            conStr.Database = IIf(strdblocation = "", DBPath & "\DV Docs\docsdb.fdb", strdblocation)
            conStr.UserID = "SYSDBA"
            conStr.Password = "masterkey"
            ' Embedded mode opens the database file inside this process rather than through a
            ' separate server.
            conStr.ServerType = FbServerType.Embedded
            conStr.Dialect = 3
            conn.ConnectionString = conStr.ToString
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Function

    <STAThread()> _
   Public Sub main(ByVal StrArgs() As String)
        Try
            Dim frmNewbackup As frmbackupWoz
            Call LoadCustomImages()
            Application.EnableVisualStyles()

            If StrArgs.Length = 0 Then
                Application.Run(New frmbackupWoz)

            Else
                ' An argument other than "/SCH" runs no form, and the program ends.
                If StrArgs(0).ToUpper = "/SCH" Then
                    Try
                        ' The rename and rename back succeed only if nothing holds the file open;
                        ' on failure frmStart is shown modally, and the scheduled run then
                        ' continues.
                        Rename(DBPath & "\DV Docs\docsdb.fdb", DBPath & "\DV Docs\temp.fdb")
                        Rename(DBPath & "\DV Docs\temp.fdb", DBPath & "\DV Docs\docsdb.fdb")
                    Catch ex As Exception

                        Dim startForm As New frmStart
                        startForm.ShowDialog()
                    End Try

                    Dim fields() As String
                    Dim schSetting As String
                    ' Expected as filename,location,split flag,size index; for example
                    ' "docs,D:\Bak,True,2" checks ChkSplit and selects size item 2.
                    schSetting = Registry.CurrentUser.OpenSubKey("Software\IXTETOR", False).GetValue("SchSetting")

                    fields = Split(schSetting, ",")



                    frmNewbackup = New frmbackupWoz
                    frmNewbackup.txtFilename.Text = fields(0)
                    frmNewbackup.txtLocation.Text = fields(1)
                    ' The text "True" or "False" converts to Boolean here; fields(3) converts to an
                    ' integer index.
                    frmNewbackup.ChkSplit.Checked = fields(2)
                    frmNewbackup.cmbfilesize.SelectedIndex = fields(3)
                    ' These settings make the wizard start an immediate backup on its third tab.
                    frmNewbackup.optbackupnow.Checked = True
                    frmNewbackup.TBbackup.SelectedIndex = 2
                    ' Set before Application.Run, so the flag is already True for the form's whole
                    ' lifetime.
                    flagSchedule = True
                    Application.Run(frmNewbackup)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Sub main")
        End Try
    End Sub

End Module
