' Lets the user pick a drawer or folder in a cabinet, drawer and folder tree read from a Firebird
' database, then saves the host Office application's active document there and records it in the
' container table. Load opens the shared connection, adds a root node with a placeholder child and
' prefills the file name from the active document. BeforeExpand swaps placeholders for database
' rows through Fill, and AfterSelect enables saving only for tags starting with DRW or FFI. Save
' picks the extension and work directory, filecheck resolves the folder id and checks for
' duplicates, and savefile saves the document and inserts the row.
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.Office.Core
Imports System.Windows.Forms
Imports FirebirdSql.Data.Firebird
Imports System.IO
Imports Microsoft.Win32
Imports System.Drawing.Imaging

Public Class frmAddins
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Fileid of an existing container row to delete once the new row is stored; filecheck sets it
    ''' only when the user agrees to replace, and Nothing compares equal to "" so no delete happens
    ''' otherwise.
    ''' </summary>
    Public tempfileid As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmAddins_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ofi As FileInfo
        Try
            openDBConnection()
            Dim n As TreeNode = New TreeNode("Document Repository")
            ' AfterSelect reads the first three characters, "-99", to keep saving disabled on the
            ' root.
            n.Tag = "-99999"
            tvfolder.Nodes.Add(n)
            ' The "*" placeholder gives the node an expand button; BeforeExpand replaces it with
            ' real children on first expansion.
            n.Nodes.Add("*")
            tvfolder.Nodes(0).Expand()
            txtFileName.Text = ""


            If oHostApp.Name = "Microsoft Word" Then
                ofi = New FileInfo(oHostApp.ActiveDocument.FullName)
            ElseIf oHostApp.Name = "Microsoft Excel" Then
                ofi = New FileInfo(oHostApp.ActiveWorkbook.FullName)
            ElseIf oHostApp.Name = "Microsoft PowerPoint" Then
                ofi = New FileInfo(oHostApp.ActivePresentation.FullName)
            End If

            ' A name with no extension is used whole and bolcheckextention is set so Save adds a
            ' default extension; otherwise the last extension is cut, e.g. "Report.v2.docx" gives
            ' "Report.v2". If the host is none of the three applications, ofi stays Nothing and
            ' the handler shows the exception.
            If StrComp(Trim(ofi.Extension), "", CompareMethod.Text) = 0 Then
                txtFileName.Text = Trim(ofi.Name)
                bolcheckextention = True
            Else
                bolcheckextention = False
                txtFileName.Text = Trim(ofi.Name.Substring(0, ofi.Name.LastIndexOf(".")))
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, DHETitle)
        End Try
    End Sub

    ''' <summary>
    ''' Each row becomes a child whose text comes from fieldname and whose Tag comes from fieldId,
    ''' with its own placeholder so it can be expanded in turn. Image 3 (folders) shows image 4 when
    ''' selected. The reader is closed and, being ByRef, the caller's variable is cleared; errors
    ''' are swallowed, leaving a partly filled node.
    ''' </summary>
    Private Sub Fill(ByVal parentNode As TreeNode, ByRef dt As FbDataReader, ByVal fieldname As String, ByVal fieldId As String, ByVal idx As Integer)
        Try
            While dt.Read
                Dim n As TreeNode = New TreeNode(dt(fieldname))
                n.Tag = dt(fieldId)
                n.ImageIndex = idx
                If idx = 3 Then
                    n.SelectedImageIndex = idx + 1
                Else
                    n.SelectedImageIndex = idx
                End If

                parentNode.Nodes.Add(n)
                n.Nodes.Add("*")
            End While
            dt.Close()
            dt = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The query is chosen by depth: the root by its text loads cabinets, a child of the root loads
    ''' drawers for its cabinetid Tag, and anything deeper loads live folders whose folderheader
    ''' equals the node's Tag. Folder children are tagged with folderFooter, so expanding one looks
    ''' up its own subfolders.
    ''' </summary>
    Private Sub tvfolder_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvfolder.BeforeExpand
        Dim cmd1 As New FbCommand
        Dim da As New FbDataAdapter
        Dim rd, rd1 As FbDataReader
        Try
            If StrComp(e.Node.Text, "Document Repository", CompareMethod.Text) = 0 Then
                cmd1 = New FbCommand("select * from cabinet", conn)
                rd = cmd1.ExecuteReader
                ' Only the first expansion loads rows; once the placeholder is gone the node keeps
                ' its children.
                If e.Node.Nodes(0).Text = "*" Then
                    e.Node.Nodes.Clear()
                    Fill(e.Node, rd, "cabinetname", "cabinetid", 1)
                End If
            ElseIf StrComp(e.Node.Parent.Text, "Document Repository", CompareMethod.Text) = 0 Then
                Try
                    cmd1 = New FbCommand("select * from Drawer where cabinetid = @cabinetid", conn)
                    cmd1.Parameters.Add(New FbParameter("@cabinetid", e.Node.Tag))
                    rd1 = cmd1.ExecuteReader
                Catch ex As Exception
                    ' The placeholder stays, so the next expand asks again.
                    MsgBox(ex.Message, MsgBoxStyle.Critical, DHETitle)
                    ' Cancelling stops the expansion, and the placeholder stays so the next expand
                    ' asks again.
                    e.Cancel = True
                    Exit Sub
                End Try

                If e.Node.Nodes(0).Text = "*" Then
                    e.Node.Nodes.Clear()
                    Fill(e.Node, rd1, "Drawername", "Drawerid", 2)
                End If
            Else

                ' Rows whose header equals their footer are excluded, since such a row would list
                ' a folder as its own child.
                cmd1 = New FbCommand("select * from Folderstructure where folderheader = @folderheader and folderheader<>folderfooter and FolderdeleteFlg = '0'", conn)
                cmd1.Parameters.Add(New FbParameter("@folderheader", e.Node.Tag))
                rd = cmd1.ExecuteReader
                If e.Node.Nodes(0).Text = "*" Then
                    e.Node.Nodes.Clear()
                    Fill(e.Node, rd, "foldername", "folderFooter", 3)
                End If
            End If
            cmd1.Dispose()
            rd = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Closes the shared connection and clears the provider's pools before notifying the main form
    ''' and closing.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            conn.Close()
            FbConnection.ClearAllPools()
            SendMessageTomainform(3)
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub tvfolder_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvfolder.AfterSelect
        Dim s As String
        Try
            ' Tags carry a type prefix from the database ids; a prefix other than the four listed
            ' leaves the controls as they were.
            s = UCase(Mid(e.Node.Tag, 1, 3))

            If s = "-99" Then
                cmdSave.Enabled = False
                txtFileDesc.Enabled = False
                txtFileName.Enabled = False
            ElseIf s = "CAB" Then
                cmdSave.Enabled = False
                txtFileDesc.Enabled = False
                txtFileName.Enabled = False
            ElseIf s = "DRW" OrElse s = "FFI" Then
                cmdSave.Enabled = True
                txtFileDesc.Enabled = True
                txtFileName.Enabled = True
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' For Word, Excel and PowerPoint the extension is the defaults .doc, .xls or .ppt when the
    ''' document name had none, else the document's own, and the DHEwork folder under the temp path
    ''' is created if needed before filecheck runs.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Try
            If Trim(txtFileName.Text) = "" Then
                MsgBox("Enter file name", MsgBoxStyle.Critical, DHETitle)
                txtFileName.Focus()
                Exit Sub
            End If
            Dim extension As String
            Dim tempdir, filen As String
            Dim document As FileInfo

            If oHostApp.Name = "Microsoft Word" Then
                document = New FileInfo(oHostApp.ActiveDocument.FullName)
                If bolcheckextention = True Then
                    extension = ".doc"
                Else
                    extension = document.Extension
                End If
                tempdir = System.IO.Path.GetTempPath()
                ' GetTempPath ends with a separator, so this check has a doubled one, which
                ' Windows path handling accepts; the stored path adds none.
                If Not Directory.Exists(tempdir & "\DHEwork") Then
                    System.IO.Directory.CreateDirectory(tempdir & "\DHEwork")
                End If
                tempdir = tempdir & "DHEwork\"
                filen = txtFileName.Text & extension
                Dim fi As New FileInfo(filen)
                filecheck(tempdir, extension)
            ElseIf oHostApp.Name = "Microsoft Excel" Then
                document = New FileInfo(oHostApp.ActiveWorkbook.FullName)
                If bolcheckextention = True Then
                    extension = ".xls"
                Else
                    extension = document.Extension
                End If
                tempdir = System.IO.Path.GetTempPath()
                If Not Directory.Exists(tempdir & "\DHEwork") Then
                    System.IO.Directory.CreateDirectory(tempdir & "\DHEwork")
                End If
                tempdir = tempdir & "DHEwork\"
                filen = txtFileName.Text & extension
                Dim fi As New FileInfo(filen)
                filecheck(tempdir, extension)
            ElseIf oHostApp.Name = "Microsoft PowerPoint" Then
                document = New FileInfo(oHostApp.ActivePresentation.FullName)
                If bolcheckextention = True Then
                    extension = ".ppt"
                Else
                    extension = document.Extension
                End If
                tempdir = System.IO.Path.GetTempPath()
                If Not Directory.Exists(tempdir & "\DHEwork") Then
                    System.IO.Directory.CreateDirectory(tempdir & "\DHEwork")
                End If
                tempdir = tempdir & "DHEwork\"
                filecheck(tempdir, extension)
            End If

            ' If filecheck never called savefile, dataadp may still be Nothing and the handler
            ' below repeats the same cleanup.
            dataadp.Dispose()
            conn.Close()
            FbConnection.ClearAllPools()
            SendMessageTomainform(2)


        Catch ex As Exception
            conn.Close()
            FbConnection.ClearAllPools()
            SendMessageTomainform(2)
        End Try
    End Sub

    Public Sub savefile(ByVal folid As String, ByVal filepath As String, ByVal filename As String)
        Try
            Dim fileID As String
            ' Fill with start 0 and maximum 1 reads at most one row, enough for AddWithKey to load
            ' the schema and keys the command builder needs for the insert.
            dataadp = New FbDataAdapter("select * from container", conn)
            Dim objBuilder As New FbCommandBuilder(dataadp)
            dataadp.MissingSchemaAction = MissingSchemaAction.AddWithKey
            dataadp.Fill(ds, 0, 1, "MyImages")
            Dim newRow As DataRow = ds.Tables("MyImages").NewRow()
            Dim newFile As FileInfo
            newFile = New FileInfo(filename)
            fileID = GetMaxNo("Fileid", "container", "FLE", 15)
            Dim savedName As String
            newRow("fileid") = fileID
            newRow("folderid") = folid
            newRow("filename") = newFile.Name
            newRow("filedesc") = Trim(txtFileDesc.Text)
            newRow("fileextid") = "1"
            newRow("filedeleteflg") = "0"
            newRow("filedatecreated") = Format(Now, "dd-MMM-yyyy HH:mm")
            newRow("filedatemodify") = Format(Now, "dd-MMM-yyyy HH:mm")
            newRow("filedateaccessed") = Format(Now, "dd-MMM-yyyy HH:mm")
            ' The fileid goes before the extension, so "Report.doc" with id X is saved as "Report
            ' - X.doc", keeping names unique in the work folder.
            savedName = newFile.Name.Substring(0, newFile.Name.LastIndexOf(".")) & " - " & newRow("Fileid") & newFile.Extension

            If oHostApp.Name = "Microsoft Word" Then
                ' SaveAs writes into the work folder, and the host document then refers to that
                ' file.
                oHostApp.ActiveDocument.SaveAs(filepath & savedName)
            ElseIf oHostApp.Name = "Microsoft Excel" Then
                oHostApp.ActiveWorkbook.SaveAs(filepath & savedName)
            ElseIf oHostApp.Name = "Microsoft PowerPoint" Then
                oHostApp.ActivePresentation.SaveAs(filepath & savedName)
            End If

            Dim savedFile As FileInfo = New FileInfo(filepath & savedName)
            ' The size is read only after SaveAs, when the file exists on disk.
            newRow("filesize") = savedFile.Length

            ds.Tables("MyImages").Rows.Add(newRow)
            System.Windows.Forms.Application.DoEvents()
            dataadp.Update(ds, "MyImages")
            ' Clearing the table keeps the next call's one-row Fill from finding this row again.
            ds.Tables("MyImages").Clear()

            ' On replace, the old row is deleted only after the new row is stored.
            If tempfileid <> "" Then
                Dim cmdd As New FbCommand("delete from container where fileid=@fileid", conn)
                cmdd.Parameters.Add(New FbParameter("@fileid", tempfileid))
                cmdd.ExecuteNonQuery()
            End If
            System.Windows.Forms.Application.DoEvents()
            ' Writes "fileid/savedName" under HKCU Software\EDA; if that key is missing,
            ' OpenSubKey returns Nothing and the handler shows the error.
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\EDA", True).SetValue("Filename", fileID & "/" & savedName)

            Me.Close()
            conn.Close()
            FbConnection.ClearAllPools()
            SendMessageTomainform(2)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, DHETitle)
            conn.Close()
            FbConnection.ClearAllPools()
            SendMessageTomainform(2)
        End Try
    End Sub

    Private Sub filecheck(ByVal dirpath As String, ByVal ext As String)
        Try
            Dim filename As String
            Dim folid As String
            ' The selected node's Tag is matched against folderfooter to find the folderid the new
            ' row will carry.
            Dim s As String = tvfolder.SelectedNode.Tag
            Dim cmd As New FbCommand("select folderid from folderstructure where folderfooter=@folderfooter", conn)
            cmd.Parameters.Add(New FbParameter("@folderfooter", s))
            folid = cmd.ExecuteScalar
            filename = txtFileName.Text & ext
            cmd = New FbCommand("select fileid from container where folderid=@folderid and filename =@filename and filedeleteflg = 0", conn)
            cmd.Parameters.Add(New FbParameter("@folderid", folid))
            cmd.Parameters.Add(New FbParameter("@filename", filename))
            ' ExecuteScalar returns Nothing when no live file has this name, and Nothing equals ""
            ' in VB string comparison, so that case saves directly.
            If Not cmd.ExecuteScalar = "" Then

                ' Answering No closes the connection and the form without saving anything.
                If MessageBox.Show("The folder already contains a file name '" & filename & "'" + vbCrLf + "Do you want to replace this folder?", DHETitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.No Then
                    conn.Close()
                    FbConnection.ClearAllPools()
                    SendMessageTomainform(2)
                    Me.Close()
                Else
                    ' The query runs again to capture the duplicate's fileid, which savefile then
                    ' deletes after inserting the new row.
                    tempfileid = cmd.ExecuteScalar
                    savefile(folid, dirpath, filename)
                    ' flg is set only after savefile returns without letting an exception escape.
                    flg = True
                End If
            Else
                savefile(folid, dirpath, filename)
                flg = True
            End If
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, DHETitle)
        End Try
    End Sub


End Class
