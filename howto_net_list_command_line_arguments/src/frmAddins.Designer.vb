Partial Public Class frmAddins
    Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAddins))
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.DirListBox1 = New Microsoft.VisualBasic.Compatibility.VB6.DirListBox
        Me.FileListBox1 = New Microsoft.VisualBasic.Compatibility.VB6.FileListBox
        Me.LblFileName = New System.Windows.Forms.Label
        Me.tvfolder = New System.Windows.Forms.TreeView
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ListBoxAddFile = New System.Windows.Forms.ListBox
        Me.lblheading = New System.Windows.Forms.Label
        Me.lblDescription = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdClose.Location = New System.Drawing.Point(379, 212)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 25)
        Me.cmdClose.TabIndex = 13
        Me.cmdClose.Text = "Close"
        '
        'cmdSave
        '
        Me.cmdSave.Enabled = False
        Me.cmdSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdSave.Location = New System.Drawing.Point(295, 212)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(75, 25)
        Me.cmdSave.TabIndex = 12
        Me.cmdSave.Text = "OK"
        '
        'DirListBox1
        '
        Me.DirListBox1.IntegralHeight = False
        Me.DirListBox1.Location = New System.Drawing.Point(280, 377)
        Me.DirListBox1.Name = "DirListBox1"
        Me.DirListBox1.Size = New System.Drawing.Size(112, 32)
        Me.DirListBox1.TabIndex = 14
        Me.DirListBox1.Visible = False
        '
        'FileListBox1
        '
        Me.FileListBox1.Location = New System.Drawing.Point(416, 385)
        Me.FileListBox1.Name = "FileListBox1"
        Me.FileListBox1.Pattern = "*.*"
        Me.FileListBox1.Size = New System.Drawing.Size(136, 17)
        Me.FileListBox1.TabIndex = 15
        Me.FileListBox1.Visible = False
        '
        'LblFileName
        '
        Me.LblFileName.Location = New System.Drawing.Point(8, 288)
        Me.LblFileName.Name = "LblFileName"
        Me.LblFileName.Size = New System.Drawing.Size(440, 16)
        Me.LblFileName.TabIndex = 16
        '
        'tvfolder
        '
        Me.tvfolder.HideSelection = False
        Me.tvfolder.ImageList = Me.ImageList1
        Me.tvfolder.Indent = 21
        Me.tvfolder.ItemHeight = 20
        Me.tvfolder.Location = New System.Drawing.Point(9, 48)
        Me.tvfolder.Name = "tvfolder"
        Me.tvfolder.Size = New System.Drawing.Size(167, 192)
        Me.tvfolder.TabIndex = 17
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(18, 18)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'ListBoxAddFile
        '
        Me.ListBoxAddFile.Location = New System.Drawing.Point(180, 48)
        Me.ListBoxAddFile.Name = "ListBoxAddFile"
        Me.ListBoxAddFile.Size = New System.Drawing.Size(275, 121)
        Me.ListBoxAddFile.TabIndex = 20
        '
        'lblheading
        '
        Me.lblheading.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblheading.ForeColor = System.Drawing.Color.Blue
        Me.lblheading.Location = New System.Drawing.Point(123, 8)
        Me.lblheading.Name = "lblheading"
        Me.lblheading.Size = New System.Drawing.Size(221, 22)
        Me.lblheading.TabIndex = 21
        Me.lblheading.Text = "Docsvault Home Edition"
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(180, 178)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(68, 16)
        Me.lblDescription.TabIndex = 22
        Me.lblDescription.Text = "Description"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(250, 174)
        Me.txtDescription.MaxLength = 200
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(206, 20)
        Me.txtDescription.TabIndex = 23
        Me.txtDescription.Text = ""
        '
        'frmAddins
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(466, 247)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.lblheading)
        Me.Controls.Add(Me.ListBoxAddFile)
        Me.Controls.Add(Me.tvfolder)
        Me.Controls.Add(Me.LblFileName)
        Me.Controls.Add(Me.FileListBox1)
        Me.Controls.Add(Me.DirListBox1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdSave)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAddins"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Docsvault Home Edition"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents DirListBox1 As Microsoft.VisualBasic.Compatibility.VB6.DirListBox
    Friend WithEvents FileListBox1 As Microsoft.VisualBasic.Compatibility.VB6.FileListBox
    Friend WithEvents LblFileName As System.Windows.Forms.Label
    Friend WithEvents tvfolder As System.Windows.Forms.TreeView
    Friend WithEvents ListBoxAddFile As System.Windows.Forms.ListBox
    Friend WithEvents lblheading As System.Windows.Forms.Label
    Public WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox

End Class
