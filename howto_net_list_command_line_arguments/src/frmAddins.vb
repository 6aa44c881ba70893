' Lets the user pick a destination in a tree of cabinets, drawers and folders read from a Firebird
' database, then stores the chosen files and folders under it. On load, AddFolderFile walks each
' chosen folder breadth first. It fills ListBoxAddFile with file paths and folderArray with
' relative folder paths. cmdSave_Click then inserts one folderstructure row per folderArray entry
' and records each new id beside its path. After that, addFileData reads each listed file into a
' container row, finding its folder through folderArray and folderNameOffset. Saving depends on
' folderEntries, firstFileCount and folderNameOffset having been set by AddFolderFile first.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices
Imports FirebirdSql.Data.Firebird
Partial Public Class frmAddins

    ''' <summary>
    ''' Number of single files at the head of ListBoxAddFile. addFileData counts it down as it
    ''' stores them, and at zero the files found inside chosen folders begin.
    ''' </summary>
    Private firstFileCount As Integer
    ''' <summary>
    ''' Column 0 holds a folder path relative to the parent of its chosen top folder, such as
    ''' "Photos\2020". Column 1 holds the folderid inserted for it during save, and stays empty when
    ''' no row was made.
    ''' </summary>
    Private folderArray(10000, 1) As String
    ''' <summary>
    ''' Indexed from 1, one slot per chosen folder in the order they were walked. Each value is the
    ''' position just after the last backslash of the full path, so "C:\Docs\Photos" gives 8 and
    ''' Substring(8) gives "Photos".
    ''' </summary>
    Private folderNameOffset(100) As Integer
    ''' <summary>
    ''' Count of filled rows in folderArray; rows at this index and above are unused.
    ''' </summary>
    Private folderEntries As Integer
    Private dataset1 As New DataSet
    Private dataadp1 As New FbDataAdapter

    ''' <summary>
    ''' Tag of the tree node selected when saving. New top folders use it as their folderheader, and
    ''' single files are filed under the folder whose folderfooter equals it.
    ''' </summary>
    Private targetTag As String

    ' declaration of the external sendmessage api function
    Private Declare Ansi Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As IntPtr, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr
    Private Declare Ansi Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

    Private DHETitle As String = "Docsvault Home Edition"

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

    Private Sub frmAddins_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim RootNode As New TreeNode("Document Repository")
            ' "-99999" starts with "-99", which tvfolder_AfterSelect maps to a disabled save
            ' button.
            RootNode.Tag = "-99999"
            Me.tvfolder.Nodes.Add(RootNode)
            ' The "*" placeholder makes the node expandable; tvfolder_BeforeExpand swaps it for
            ' real children the first time the node opens.
            RootNode.Nodes.Add("*")
            ' Expanding raises BeforeExpand, so the cabinets load at once.
            Me.tvfolder.Nodes(0).Expand()
            optimizeMemory()
            ' The list of files and folders is built before any save can happen. Save stays off
            ' until a drawer or folder is selected, and any error in these steps is discarded.
            AddFolderFile()
            cmdSave.Enabled = False
            optimizeMemory()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Turns every remaining row of the reader into a child node, with the text taken from
    ''' fieldname and the Tag from fieldId. Each child gets its own "*" placeholder so it can be
    ''' expanded in turn. Because dt is ByRef, the caller's reader variable is closed and cleared
    ''' here.
    ''' </summary>
    Private Sub Fill(ByVal parentNode As TreeNode, ByRef dt As FbDataReader, ByVal fieldname As String, ByVal fieldId As String, ByVal idx As Integer)
        Try

            While (dt.Read())
                Dim theNode As New TreeNode(dt.Item(fieldname))
                theNode.Tag = dt.Item(fieldId)
                theNode.ImageIndex = idx
                ' Image index 3 is used for folders, which show image 4 while selected; the other
                ' levels use one image for both states.
                If idx = 3 Then
                    theNode.SelectedImageIndex = idx + 1
                Else
                    theNode.SelectedImageIndex = idx
                End If
                parentNode.Nodes.Add(theNode)
                theNode.Nodes.Add("*")
            End While
            dt.Close()
            dt = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The level to load is chosen by position. The root loads cabinets, a child of the root loads
    ''' the drawers with its cabinetid, and any deeper node loads the folders whose folderheader
    ''' equals its Tag. Folder nodes are tagged with their folderFooter, so a folder's children are
    ''' the rows whose folderheader holds that footer.
    ''' </summary>
    Private Sub tvfolder_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvfolder.BeforeExpand
        Dim theCmd As New FbCommand
        Dim theDa As New FbDataAdapter
        Dim theDr As FbDataReader
        Dim theCDr As FbDataReader
        Try


            'check for '*' in child nodes
            If StrComp(e.Node.Text, "Document Repository", CompareMethod.Text) = 0 Then
                theCmd = New FbCommand("select * from cabinet", conn)
                theDr = theCmd.ExecuteReader()
                ' The query runs on every expansion, but the nodes are only filled while the
                ' placeholder is still the first child, so nodes already loaded are left as they
                ' are.
                If (e.Node.Nodes(0).Text = "*") Then
                    'code to check for expand node.
                    e.Node.Nodes.Clear()
                    Me.Fill(e.Node, theDr, "cabinetname", "cabinetid", 1)
                End If
            ElseIf StrComp(e.Node.Parent.Text, "Document Repository", CompareMethod.Text) = 0 Then
                Try
                    theCmd = New FbCommand("select * from Drawer where cabinetid = @cabinetid", conn)
                    theCmd.Parameters.Add("@cabinetid", e.Node.Tag)
                    theCDr = theCmd.ExecuteReader()
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
                If (e.Node.Nodes(0).Text = "*") Then
                    e.Node.Nodes.Clear()
                    Me.Fill(e.Node, theCDr, "Drawername", "Drawerid", 2)
                End If
            Else
                ' Rows whose folderheader equals their own folderfooter are left out, so no folder
                ' lists itself as its own child; only rows flagged '0' appear.
                theCmd = New FbCommand("select * from Folderstructure where folderheader = @folderheader and folderheader<>folderfooter and FolderdeleteFlg = '0'", conn)
                theCmd.Parameters.Add("@folderheader", e.Node.Tag)
                theDr = theCmd.ExecuteReader()
                If (e.Node.Nodes(0).Text = "*") Then
                    e.Node.Nodes.Clear()
                    Me.Fill(e.Node, theDr, "foldername", "folderFooter", 3)
                End If
            End If
            theCmd.Dispose()

            theDr = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Has no Handles clause; the close button's click is handled by cmdClose_Click_1, which runs
    ''' the same steps.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        conn.Close()
        FbConnection.ClearAllPools()
        SendMessageTomainform(3)
        Me.Close()
    End Sub

    Private Sub tvfolder_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvfolder.AfterSelect
        Try
            Dim tagPrefix As String
            ' The first three characters of the Tag, in upper case, give the node kind. Only "DRW"
            ' and "FFI" tags (drawers and folders) can receive files, and any other prefix leaves
            ' the button unchanged.
            tagPrefix = UCase(Mid(e.Node.Tag, 1, 3))
            Select Case tagPrefix
                Case "-99"
                    cmdSave.Enabled = False
                Case "CAB"
                    cmdSave.Enabled = False
                Case "DRW"
                    cmdSave.Enabled = True
                Case "FFI"
                    cmdSave.Enabled = True
            End Select
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Fills ListBoxAddFile with full paths. Single files come first, then each chosen folder's
    ''' files breadth first. Each subfolder's relative path goes into folderArray. Entries that are
    ''' neither file nor folder are dropped.
    ''' </summary>
    Function AddFolderFile()
        Dim collFile As New Collection
        Dim i As Integer
        Dim fs As New Scripting.FileSystemObjectClass
        folderEntries = 0         'starts from bottom folder
        firstFileCount = 0
        Try
            ' First pass: every entry of collFolder that is an existing file is listed at once, so
            ' single files precede all folder contents.
            For i = 1 To collFolder.Count
                If fs.FileExists(collFolder(i)) = True Then
                    ListBoxAddFile.Items.Add(collFolder(i))
                    firstFileCount = firstFileCount + 1
                End If
            Next i
            Dim cnt As Integer
            cnt = 0
            ' The bound is read once at loop start, and each pass handles and removes the front
            ' entry. With {"C:\a.txt", "C:\Docs"}, the first pass drops the file, which was
            ' already listed, and the second walks the folder.
            For i = 1 To collFolder.Count
                If fs.FolderExists(collFolder(1)) = True Then
                    cnt = cnt + 1
                    ' For "C:\Docs\Photos" this stores 8, so every path under it is cut to begin
                    ' at "Photos".
                    folderNameOffset(cnt) = collFolder(1).LastIndexOf("\") + 1
                    DirListBox1.Path = collFolder(1)

                    collFolder.Remove(1)
                    ' collFile is the queue of directories still to visit, seeded with the chosen
                    ' folder.
                    collFile.Add(DirListBox1.Path)
                    FileListBox1.Path = DirListBox1.Path
                    ' The chosen folder itself is entered first, with just its own name, such as
                    ' "Photos".
                    folderArray(folderEntries, 0) = DirListBox1.Path.Substring(folderNameOffset(cnt))
                    folderEntries = folderEntries + 1
                    ' Breadth-first walk: take the head of the queue, list its files, queue its
                    ' subdirectories, then drop the head, until the queue is empty.
                    Do
                        DirListBox1.Path = collFile(1)
                        FileListBox1.Path = DirListBox1.Path
                        Do While FileListBox1.Items.Count <> 0
                            ' A path that already ends in a backslash, as a drive root does, would
                            ' otherwise get a doubled separator.
                            If VB.Right(DirListBox1.Path, 1) = "\" Then
                                ListBoxAddFile.Items.Add(DirListBox1.Path & FileListBox1.Items(0))
                            Else
                                ListBoxAddFile.Items.Add(DirListBox1.Path & "\" & FileListBox1.Items(0))
                            End If
                            ' Removing item 0 each time consumes the file list, which ends the
                            ' inner loop.
                            FileListBox1.Items.RemoveAt(0)
                        Loop

                        ' Each subdirectory gets its relative path in folderArray and joins the
                        ' queue. A parent entry is therefore always written before its children's.
                        Do While DirListBox1.DirListCount <> 0
                            folderArray(folderEntries, 0) = (DirListBox1.DirList(0)).Substring(folderNameOffset(cnt))
                            folderEntries = folderEntries + 1
                            collFile.Add(DirListBox1.DirList(0))
                            DirListBox1.Items.RemoveAt(0)
                        Loop
                        ' Removes the directory just handled from the front of the queue.
                        collFile.Remove(1)
                    Loop Until collFile.Count = 0
                Else
                    collFolder.Remove(1)
                End If
            Next i
        Catch ex As Exception
            MessageBox.Show(ex.Message, DHETitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Inserts folder rows, then stores files, then closes the connection and the form. An error is
    ''' shown, and the connection and the form are closed.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' Entries are handled in folderArray order, so a parent always gets its folderid before
        ' any child looks it up.
        Dim insCmd As FbCommand
        Dim dr1 As FbDataReader
        Dim i As Integer
        Dim newFldrId As String, newFileId As String
        Dim inserted As Boolean
        Dim keepExisting As Boolean
        Try
            targetTag = tvfolder.SelectedNode.Tag
            For i = 0 To folderEntries - 1
                inserted = False
                ' LastIndexOf returns -1 when the path has no backslash, which marks a chosen top
                ' folder; StrComp compares the two as text.
                If StrComp(folderArray(i, 0).LastIndexOf("\"), -1, CompareMethod.Text) = 0 Then
                    insCmd = New FbCommand("select * from folderstructure where folderheader=@folderheader and foldername=@foldername", conn)    'check if folder name exists
                    insCmd.Parameters.Add("@folderheader", targetTag)
                    insCmd.Parameters.Add("@foldername", folderArray(i, 0))

                    dr1 = insCmd.ExecuteReader()
                    ' A row means a folder of this name already sits directly under the target
                    ' node.
                    If dr1.Read Then
                        If (MessageBox.Show("This folder already contains a folder name '" & folderArray(i, 0) & "'" + Chr(13) + Chr(10) + "Do you want to replace this folder?", DHETitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.No) Then
                            keepExisting = True
                        Else
                            ' The existing folder and every folder below it are removed by its
                            ' footer before the new row is added.
                            Delete4mDB(dr1.Item("Folderfooter"))        'Folder Name = dr1("Folderfooter")
                            keepExisting = False
                        End If
                    Else
                        keepExisting = False
                    End If
                    dr1.Close()

                    If keepExisting = False Then
                        ' New ids come from GetMaxNo with the prefixes "FDR" and "FFI". The "FFI"
                        ' footer prefix is what tvfolder_AfterSelect looks for on folder nodes.
                        newFldrId = GetMaxNo("folderid", "folderstructure", "FDR", 15)
                        insCmd = New FbCommand("insert into Folderstructure (folderid,folderheader,foldername,folderfooter,folderdeleteflg,folderdesc) " & _
                        "values(@folderid,@folderheader,@foldername,@folderfooter, 0,@folderdesc)", conn)
                        insCmd.Parameters.Add("@folderid", newFldrId)
                        insCmd.Parameters.Add("@folderheader", targetTag)
                        insCmd.Parameters.Add("@foldername", folderArray(i, 0))
                        insCmd.Parameters.Add("@folderfooter", GetMaxNo("folderfooter", "folderstructure", "FFI", 15))
                        insCmd.Parameters.Add("@folderdesc", Trim(txtDescription.Text))
                        insCmd.ExecuteNonQuery()
                        ' The new id is kept in column 1 so that this folder's subfolders can find
                        ' their parent row.
                        folderArray(i, 1) = newFldrId
                        inserted = True
                    End If

                End If

                ' keepExisting is not reset for nested entries. Subfolders of a top folder the user
                ' declined inherit True and are skipped along with it.
                If keepExisting = False Then     'if user does not replace the folder name
                    If inserted = False Then     'if not found folder record insert folder from bottom up
                        Dim lstCnt As Integer
                        Dim parentPath As String
                        Dim folderName As String
                        Dim i1 As Integer
                        Dim parentFooter As String

                        lstCnt = folderEntries
                        parentPath = folderArray(i, 0)
                        ' The last path segment is found with two reversals. "Photos\2020\May"
                        ' gives "May", and parentPath becomes "Photos\2020", the parent entry to
                        ' search for.
                        folderName = StrReverse(parentPath)
                        folderName = StrReverse(folderName.Substring(0, folderName.IndexOf("\")))
                        parentPath = parentPath.Substring(0, parentPath.LastIndexOf("\"))    'search for the header of folder

                        ' Looks for the parent entry, reads its folderfooter through its stored
                        ' folderid, and uses that footer as this row's folderheader. This matches
                        ' how tvfolder_BeforeExpand finds children.
                        For i1 = 0 To lstCnt - 1
                            If StrComp(parentPath, folderArray(i1, 0), CompareMethod.Text) = 0 Then    'if header folder found
                                insCmd = New FbCommand("select folderfooter from folderstructure where folderid=@folderid", conn)
                                insCmd.Parameters.Add("@folderid", folderArray(i1, 1))
                                parentFooter = insCmd.ExecuteScalar
                                newFldrId = GetMaxNo("folderid", "folderstructure", "FDR", 15)
                                insCmd = New FbCommand("insert into Folderstructure (folderid,folderheader,foldername,folderfooter,folderdeleteflg,folderdesc) " & _
                                "values(@folderid,@folderheader,@foldername,@folderfooter,0,@folderdesc)", conn)
                                insCmd.Parameters.Add("@folderid", newFldrId)
                                insCmd.Parameters.Add("@folderheader", parentFooter)
                                insCmd.Parameters.Add("@foldername", folderName)
                                insCmd.Parameters.Add("@folderfooter", GetMaxNo("folderfooter", "folderstructure", "FFI", 15))
                                insCmd.Parameters.Add("@folderdesc", Trim(txtDescription.Text))
                                insCmd.ExecuteNonQuery()

                                ' Recording the id lets deeper entries and the files in this
                                ' folder refer to it.
                                folderArray(i, 1) = newFldrId
                                Exit For     'exit loop when found
                            End If
                        Next i1
                    End If
                End If
            Next i
            ' Files are stored only after all folder rows exist, because each file takes its
            ' folder id from folderArray.
            addFileData(ListBoxAddFile)

            ' After a full save, the connection is closed, pools are cleared, message 3 is passed
            ' to SendMessageTomainform and the form shuts.
            insCmd = Nothing
            cmdSave.Enabled = True
            conn.Close()
            FbConnection.ClearAllPools()
            SendMessageTomainform(3)
            Me.Close()
        Catch ex As Exception
            ' The error path runs the same closing steps as the success path, so the form never
            ' stays open after a save attempt.
            MessageBox.Show(ex.Message, DHETitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            conn.Close()
            FbConnection.ClearAllPools()
            SendMessageTomainform(3)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs Count passes but always reads item 0 and then removes it, consuming the list front to
    ''' back. Single files come first, then each chosen folder's files in the order AddFolderFile
    ''' walked them.
    ''' </summary>
    Sub addFileData(ByVal listbox1 As ListBox)
        Dim insCmd As FbCommand
        Dim storeFile As Boolean
        Dim replacing As Boolean
        Dim folderId As String
        Dim fileId As String
        Dim folderSkipped As Boolean
        Dim fs As New Scripting.FileSystemObjectClass
        Dim foldercnt As Integer = 1
        Dim folderPrefix As String
        Dim i As Integer
        Dim fdrname As String
        ' Copies taken before the loop starts. firstFileCount is counted down inside the loop,
        ' while singleFiles keeps the original count to mark where folder files begin.
        Dim folderCounter As Integer = folderEntries
        Dim singleFiles As Integer = firstFileCount
        Dim ppCnt As Integer
        Dim FldName As String
        Dim RfileName As String
        Dim lastFolder As String
        Dim sql As String
        Dim sql2 As String

        Try
            sql = "select * from fileExtension"
            dataadp1 = New FbDataAdapter(sql, conn)
            sql2 = "select * from container"
            ' The command builder derives the insert used by Update from this select.
            dataadp = New FbDataAdapter(sql2, conn)
            Dim cmdbldr As New FbCommandBuilder(dataadp)
            dataadp.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' Fill loads at most one row, starting at record 0, into "MyImages", together with the
            ' key schema. This gives NewRow the container columns.
            dataadp.Fill(dataset1, 0, 1, "MyImages")

            For i = 0 To listbox1.Items.Count - 1

                ' Once no single files remain, each entry belongs to a chosen folder.
                If firstFileCount < 1 Then   'insert each file from list folder
                    fdrname = listbox1.Items(0)
                    ' With offset 8, "C:\Docs\Photos\2020\a.jpg" becomes "Photos\2020\a.jpg". That
                    ' gives RfileName "a.jpg" and FldName "Photos\2020", which matches a
                    ' folderArray entry.
                    fdrname = fdrname.Substring(folderNameOffset(foldercnt))
                    RfileName = StrReverse(fdrname)
                    RfileName = StrReverse(RfileName.Substring(0, RfileName.IndexOf("\")))
                    FldName = fdrname.Substring(0, fdrname.LastIndexOf("\"))
                    LblFileName.Text = listbox1.Items(0)
                    ' lastFolder holds the last matched folder, so consecutive files in one folder
                    ' skip the search. folderSkipped True marks a folder with no new id, and its files
                    ' are not stored.
                    If StrComp(lastFolder, FldName, CompareMethod.Text) <> 0 Then     'same file name nor create new record folder id

                        For ppCnt = 0 To folderCounter - 1
                            If StrComp(folderArray(ppCnt, 0), FldName, CompareMethod.Text) = 0 Then
                                lastFolder = folderArray(ppCnt, 0)
                                folderId = folderArray(ppCnt, 1)

                                If folderId = "" Then

                                    folderSkipped = True
                                Else
                                    folderSkipped = False
                                End If
                                Exit For    'exit loop once folder found
                            End If
                        Next
                    End If
                    storeFile = True
                Else
                    firstFileCount = firstFileCount - 1
                    ' Single files go straight into the folder whose folderfooter is the selected
                    ' node's Tag.
                    insCmd = New FbCommand("select folderid from folderstructure where folderfooter=@folderfooter", conn)
                    insCmd.Parameters.Add("@folderfooter", targetTag)
                    folderId = insCmd.ExecuteScalar
                    RfileName = StrReverse(listbox1.Items(0))
                    RfileName = StrReverse(RfileName.Substring(0, RfileName.IndexOf("\")))
                    insCmd = New FbCommand("select fileid from container where folderid=@folderid and filename =@filename and filedeleteflg = 0", conn)
                    insCmd.Parameters.Add("@folderid", folderId)
                    insCmd.Parameters.Add("@filename", RfileName)
                    ' A match means an undeleted file with this name is already in the target
                    ' folder. No skips the file. Yes deletes that row and reuses its fileid, and
                    ' replacing True means keep that id.
                    If insCmd.ExecuteScalar <> "" Then

                        If MessageBox.Show("The Folder already contains a file name '" & RfileName & "'" + Chr(13) + Chr(10) + "Do you want to replace this folder", "Docsvault", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.No Then

                            storeFile = False
                        Else
                            storeFile = True
                            replacing = True
                            ' The query runs again to get the fileid of the row about to be
                            ' deleted, and that id is reused for the new row.
                            fileId = insCmd.ExecuteScalar
                            dataadp.DeleteCommand = New FbCommand("delete from container where fileid=@fileid", conn)
                            dataadp.DeleteCommand.Parameters.Add("@fileid", fileId)
                            dataadp.DeleteCommand.ExecuteNonQuery()
                        End If
                    Else
                        storeFile = True
                        replacing = False
                    End If
                    insCmd.Dispose()
                End If


                ' storeFile False means the user kept the existing file.
                If storeFile = True And folderSkipped = False Then   'insert file found record folder id

                    ' The whole file is read into memory. A byte array bounded by Length - 1 has
                    ' exactly Length bytes.
                    Dim stream As New System.IO.FileStream(listbox1.Items(0), System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Read)

                    Dim binaryData(stream.Length - 1) As Byte

                    stream.Read(binaryData, 0, stream.Length)

                    stream.Close()

                    Dim dRow As DataRow = dataset1.Tables("MyImages").NewRow

                    ' A fresh id is drawn unless a replaced row's id is being reused. replacing is
                    ' then cleared so the next file gets its own id.
                    If replacing = False Then
                        fileId = GetMaxNo("Fileid", "container", "FLE", 15)
                    End If
                    replacing = False
                    dRow("fileid") = fileId
                    dRow("folderid") = folderId
                    dRow("filename") = RfileName
                    dRow("filedesc") = Trim(txtDescription.Text)
                    dRow("fileextid") = "1"
                    dRow("filedeleteflg") = "0"
                    dRow("filestorage") = binaryData
                    ' Dates are stored as text with a month abbreviation and a 12-hour time with
                    ' an AM/PM marker.
                    dRow("filedatecreated") = Format(Now, "dd-MMM-yyyy hh:mm tt")
                    dRow("filedatemodify") = Format(Now, "dd-MMM-yyyy hh:mm tt")
                    dRow("filedateaccessed") = Format(Now, "dd-MMM-yyyy hh:mm tt")
                    dRow("filesize") = fs.GetFile(listbox1.Items(0)).Size

                    dataset1.Tables("MyImages").Rows.Add(dRow)
                    ' Update sends the newly added row to the container table as an insert.
                    dataadp.Update(dataset1, "MyImages")

                End If
                ' Keeps the path just handled, so the check below can tell whether the next entry
                ' is in the same chosen folder.
                fdrname = listbox1.Items(0)
                listbox1.Items.RemoveAt(0)
                listbox1.Refresh()

                System.Windows.Forms.Application.DoEvents()
                ' folderPrefix is the part of the path before the current top folder's name. When the
                ' next entry no longer starts with it, the next chosen folder's files begin and
                ' foldercnt moves to that folder's offset. Folders with the same parent have equal
                ' offsets. Single files belong to no chosen folder and move nothing.
                If i >= singleFiles Then
                    ' Removing everything from the offset on leaves the prefix, so
                    ' "C:\Docs\Photos\a.jpg" at offset 8 gives "C:\Docs\".
                    folderPrefix = fdrname.Remove(folderNameOffset(foldercnt), fdrname.Length - folderNameOffset(foldercnt))
                    If listbox1.Items.Count > 0 Then
                        If listbox1.Items(0).StartsWith(folderPrefix) Then
                        Else
                            foldercnt = foldercnt + 1
                        End If
                    End If
                End If

            Next i
            dataset1 = Nothing
            dataadp = Nothing
        Catch ex As Exception
            ' cmdSave_Click shows the error.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Removes the row whose folderfooter is sTag, then works through a queue of footers breadth
    ''' first. For each footer it first queues the footers of its child rows, then deletes those
    ''' children, so deeper levels are reached before their parent rows vanish. Only folderstructure
    ''' rows are deleted, and errors are discarded.
    ''' </summary>
    Function Delete4mDB(ByVal sTag As String)
        Dim collFld As Collection
        Dim dtadp, dtadp1 As FbDataAdapter
        Dim dtReader As FbDataReader
        Dim dtadp5 As FbDataAdapter
        Dim sqlstr As String
        Try


            collFld = New Collection
            dtadp1 = New FbDataAdapter
            dtadp = New FbDataAdapter
            dtadp5 = New FbDataAdapter
            collFld.Add(sTag)
            sqlstr = "Delete from folderstructure where Folderfooter = @folderfooter"
            dtadp1.DeleteCommand = New FbCommand(sqlstr, conn)
            dtadp1.DeleteCommand.Parameters.Add("@folderfooter", collFld(1))
            dtadp1.DeleteCommand.ExecuteNonQuery()                          'delete file no for DB

            Do While collFld.Count > 0                  'second level searching
                dtadp5.SelectCommand = New FbCommand("select * from folderstructure where folderheader = @folderheader ", conn)
                dtadp5.SelectCommand.Parameters.Add("@folderheader", collFld(1))

                dtReader = dtadp5.SelectCommand.ExecuteReader()             'loop all folder name in second level
                Do While dtReader.Read()
                    ' A row whose footer equals its header would requeue its own footer, so it is
                    ' not added.
                    If dtReader.Item("FolderFooter") <> dtReader.Item("Folderheader") Then
                        collFld.Add(dtReader.Item("FolderFooter"))
                    End If
                Loop
                dtReader.Close()
                dtadp1.DeleteCommand = New FbCommand("Delete from folderstructure where Folderheader = @folderheader", conn)
                dtadp1.DeleteCommand.Parameters.Add("@folderheader", collFld(1))
                dtadp1.DeleteCommand.ExecuteNonQuery()                       'if 2nd level contain > 2 folder or more get into next level
                collFld.Remove(1)                       'remove listing
            Loop
            collFld = Nothing
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Closes the connection, clears the connection pools, passes 3 to SendMessageTomainform and
    ''' closes the form without saving.
    ''' </summary>
    Private Sub cmdClose_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        conn.Close()
        FbConnection.ClearAllPools()
        SendMessageTomainform(3)
        Me.Close()

    End Sub

    Private Sub frmAddins_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

    End Sub
End Class
