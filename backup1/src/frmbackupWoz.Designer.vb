Option Strict Off
Option Explicit On 


Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Data.SqlClient
Imports System.math
Imports backupwoz.TaskScheduler
Imports System.Management
Partial Public Class frmbackupWoz
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmbackupWoz))
		Me.CmdCancel = New System.Windows.Forms.Button
		Me.cmdNext = New System.Windows.Forms.Button
		Me.cmdback = New System.Windows.Forms.Button
		Me.TBbackup = New System.Windows.Forms.TabControl
		Me.TBMain = New System.Windows.Forms.TabPage
		Me.Panel2 = New System.Windows.Forms.Panel
		Me.picmainstat = New System.Windows.Forms.PictureBox
		Me.lbldescription = New System.Windows.Forms.Label
		Me.optBackup = New System.Windows.Forms.RadioButton
		Me.optRestore = New System.Windows.Forms.RadioButton
		Me.LOCALCD = New System.Windows.Forms.TabPage
		Me.Panel3 = New System.Windows.Forms.Panel
		Me.OptLocal = New System.Windows.Forms.RadioButton
		Me.OptCDDVD = New System.Windows.Forms.RadioButton
		Me.txtFilename = New System.Windows.Forms.TextBox
		Me.Label13 = New System.Windows.Forms.Label
		Me.Panel4 = New System.Windows.Forms.Panel
		Me.cmbfilesize = New System.Windows.Forms.ComboBox
		Me.cmdbrowse = New System.Windows.Forms.Button
		Me.txtLocation = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label3 = New System.Windows.Forms.Label
		Me.ChkSplit = New System.Windows.Forms.CheckBox
		Me.Panel5 = New System.Windows.Forms.Panel
		Me.cbSpeed = New System.Windows.Forms.ComboBox
		Me.cmdsplitCD = New System.Windows.Forms.ComboBox
		Me.cmberasetype = New System.Windows.Forms.ComboBox
		Me.lblmedia = New System.Windows.Forms.Label
		Me.CmbDevicelist = New System.Windows.Forms.ComboBox
		Me.Label4 = New System.Windows.Forms.Label
		Me.Label5 = New System.Windows.Forms.Label
		Me.chkerasecd = New System.Windows.Forms.CheckBox
		Me.Label14 = New System.Windows.Forms.Label
		Me.chkfinalize = New System.Windows.Forms.CheckBox
		Me.Label16 = New System.Windows.Forms.Label
		Me.tbschedule = New System.Windows.Forms.TabPage
		Me.pnlSchedule = New System.Windows.Forms.Panel
		Me.Panel7 = New System.Windows.Forms.Panel
		Me.optbackupnow = New System.Windows.Forms.RadioButton
		Me.optSchedule = New System.Windows.Forms.RadioButton
		Me.cmbschedule = New System.Windows.Forms.ComboBox
		Me.dtstarttime = New System.Windows.Forms.DateTimePicker
		Me.Label11 = New System.Windows.Forms.Label
		Me.pnlWeekly = New System.Windows.Forms.Panel
		Me.chkmonday = New System.Windows.Forms.CheckBox
		Me.chktuesday = New System.Windows.Forms.CheckBox
		Me.chkwednesday = New System.Windows.Forms.CheckBox
		Me.chkthursday = New System.Windows.Forms.CheckBox
		Me.chkfriday = New System.Windows.Forms.CheckBox
		Me.chksaturday = New System.Windows.Forms.CheckBox
		Me.chksunday = New System.Windows.Forms.CheckBox
		Me.Label12 = New System.Windows.Forms.Label
		Me.pnlOnce = New System.Windows.Forms.Panel
		Me.dtdatepick = New System.Windows.Forms.DateTimePicker
		Me.Label7 = New System.Windows.Forms.Label
		Me.pnlMonthly = New System.Windows.Forms.Panel
		Me.Label8 = New System.Windows.Forms.Label
		Me.Label9 = New System.Windows.Forms.Label
		Me.cmbdayofmonth = New System.Windows.Forms.ComboBox
		Me.TBRunBackup = New System.Windows.Forms.TabPage
		Me.PicStatusImage = New System.Windows.Forms.PictureBox
		Me.lbldevicestat = New System.Windows.Forms.Label
		Me.lblmessage = New System.Windows.Forms.Label
		Me.lblStatus = New System.Windows.Forms.Label
		Me.TbRestore = New System.Windows.Forms.TabPage
		Me.pnlRestore = New System.Windows.Forms.Panel
		Me.OptFileRestore = New System.Windows.Forms.RadioButton
		Me.OptRestoreCDDvd = New System.Windows.Forms.RadioButton
		Me.pnlCDRestore = New System.Windows.Forms.Panel
		Me.cmbdrivelist = New System.Windows.Forms.ComboBox
		Me.Label10 = New System.Windows.Forms.Label
		Me.lblfiledescription = New System.Windows.Forms.Label
		Me.lblfilename = New System.Windows.Forms.Label
		Me.lbldatetime = New System.Windows.Forms.Label
		Me.cmbRestorepoint = New System.Windows.Forms.ComboBox
		Me.Label15 = New System.Windows.Forms.Label
		Me.pnlFileRestore = New System.Windows.Forms.Panel
		Me.lblfiledescription1 = New System.Windows.Forms.Label
		Me.lblfilename1 = New System.Windows.Forms.Label
		Me.lbldatetime1 = New System.Windows.Forms.Label
		Me.txtrestorepath = New System.Windows.Forms.TextBox
		Me.Button1 = New System.Windows.Forms.Button
		Me.Label6 = New System.Windows.Forms.Label
		Me.Timer1 = New System.Timers.Timer
		Me.MagicCD = New AxMCDBURNERCONLib.AxMCDBurner
		Me.TBbackup.SuspendLayout()
		Me.TBMain.SuspendLayout()
		Me.Panel2.SuspendLayout()
		Me.LOCALCD.SuspendLayout()
		Me.Panel3.SuspendLayout()
		Me.Panel4.SuspendLayout()
		Me.Panel5.SuspendLayout()
		Me.tbschedule.SuspendLayout()
		Me.pnlSchedule.SuspendLayout()
		Me.Panel7.SuspendLayout()
		Me.pnlWeekly.SuspendLayout()
		Me.pnlOnce.SuspendLayout()
		Me.pnlMonthly.SuspendLayout()
		Me.TBRunBackup.SuspendLayout()
		Me.TbRestore.SuspendLayout()
		Me.pnlRestore.SuspendLayout()
		Me.pnlCDRestore.SuspendLayout()
		Me.pnlFileRestore.SuspendLayout()
		CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.MagicCD, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'CmdCancel
		'
		Me.CmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.CmdCancel.Location = New System.Drawing.Point(472, 274)
		Me.CmdCancel.Name = "CmdCancel"
		Me.CmdCancel.Size = New System.Drawing.Size(76, 28)
		Me.CmdCancel.TabIndex = 3
		Me.CmdCancel.Text = "&Close"
		'
		'cmdNext
		'
		Me.cmdNext.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdNext.Location = New System.Drawing.Point(394, 274)
		Me.cmdNext.Name = "cmdNext"
		Me.cmdNext.Size = New System.Drawing.Size(76, 28)
		Me.cmdNext.TabIndex = 2
		Me.cmdNext.Text = "&Next >>"
		'
		'cmdback
		'
		Me.cmdback.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdback.Location = New System.Drawing.Point(316, 274)
		Me.cmdback.Name = "cmdback"
		Me.cmdback.Size = New System.Drawing.Size(76, 28)
		Me.cmdback.TabIndex = 1
		Me.cmdback.Text = "<< &Back"
		'
		'TBbackup
		'
		Me.TBbackup.Controls.Add(Me.TBMain)
		Me.TBbackup.Controls.Add(Me.LOCALCD)
		Me.TBbackup.Controls.Add(Me.tbschedule)
		Me.TBbackup.Controls.Add(Me.TBRunBackup)
		Me.TBbackup.Controls.Add(Me.TbRestore)
		Me.TBbackup.Location = New System.Drawing.Point(-4, -22)
		Me.TBbackup.Name = "TBbackup"
		Me.TBbackup.SelectedIndex = 0
		Me.TBbackup.Size = New System.Drawing.Size(562, 290)
		Me.TBbackup.TabIndex = 0
		Me.TBbackup.TabStop = False
		'
		'TBMain
		'
		Me.TBMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(200, Byte), Integer))
		Me.TBMain.Controls.Add(Me.Panel2)
		Me.TBMain.Location = New System.Drawing.Point(4, 22)
		Me.TBMain.Name = "TBMain"
		Me.TBMain.Size = New System.Drawing.Size(554, 264)
		Me.TBMain.TabIndex = 0
		Me.TBMain.Text = "main"
		'
		'Panel2
		'
		Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(208, Byte), Integer), CType(CType(200, Byte), Integer))
		Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Panel2.Controls.Add(Me.picmainstat)
		Me.Panel2.Controls.Add(Me.lbldescription)
		Me.Panel2.Controls.Add(Me.optBackup)
		Me.Panel2.Controls.Add(Me.optRestore)
		Me.Panel2.Location = New System.Drawing.Point(9, 10)
		Me.Panel2.Name = "Panel2"
		Me.Panel2.Size = New System.Drawing.Size(536, 245)
		Me.Panel2.TabIndex = 0
		'
		'picmainstat
		'
		Me.picmainstat.BackColor = System.Drawing.Color.Transparent
		Me.picmainstat.Location = New System.Drawing.Point(18, 88)
		Me.picmainstat.Name = "picmainstat"
		Me.picmainstat.Size = New System.Drawing.Size(168, 102)
		Me.picmainstat.TabIndex = 12
		Me.picmainstat.TabStop = False
		'
		'lbldescription
		'
		Me.lbldescription.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(200, Byte), Integer))
		Me.lbldescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lbldescription.Location = New System.Drawing.Point(194, 105)
		Me.lbldescription.Name = "lbldescription"
		Me.lbldescription.Size = New System.Drawing.Size(290, 59)
		Me.lbldescription.TabIndex = 11
		'
		'optBackup
		'
		Me.optBackup.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(200, Byte), Integer))
		Me.optBackup.Checked = True
		Me.optBackup.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.optBackup.Location = New System.Drawing.Point(12, 26)
		Me.optBackup.Name = "optBackup"
		Me.optBackup.Size = New System.Drawing.Size(164, 18)
		Me.optBackup.TabIndex = 0
		Me.optBackup.TabStop = True
		Me.optBackup.Text = "&Backup documents repository"
		'
		'optRestore
		'
		Me.optRestore.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(200, Byte), Integer))
		Me.optRestore.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.optRestore.Location = New System.Drawing.Point(12, 58)
		Me.optRestore.Name = "optRestore"
		Me.optRestore.Size = New System.Drawing.Size(164, 18)
		Me.optRestore.TabIndex = 1
		Me.optRestore.Text = "&Restore documents repository"
		'
		'LOCALCD
		'
		Me.LOCALCD.Controls.Add(Me.Panel3)
		Me.LOCALCD.Location = New System.Drawing.Point(4, 22)
		Me.LOCALCD.Name = "LOCALCD"
		Me.LOCALCD.Size = New System.Drawing.Size(554, 264)
		Me.LOCALCD.TabIndex = 1
		Me.LOCALCD.Text = "CDLOCAL"
		'
		'Panel3
		'
		Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(208, Byte), Integer), CType(CType(200, Byte), Integer))
		Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Panel3.Controls.Add(Me.OptLocal)
		Me.Panel3.Controls.Add(Me.OptCDDVD)
		Me.Panel3.Controls.Add(Me.txtFilename)
		Me.Panel3.Controls.Add(Me.Label13)
		Me.Panel3.Controls.Add(Me.Panel4)
		Me.Panel3.Controls.Add(Me.Panel5)
		Me.Panel3.Location = New System.Drawing.Point(9, 10)
		Me.Panel3.Name = "Panel3"
		Me.Panel3.Size = New System.Drawing.Size(536, 245)
		Me.Panel3.TabIndex = 0
		'
		'OptLocal
		'
		Me.OptLocal.Checked = True
		Me.OptLocal.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.OptLocal.Location = New System.Drawing.Point(21, 33)
		Me.OptLocal.Name = "OptLocal"
		Me.OptLocal.Size = New System.Drawing.Size(172, 18)
		Me.OptLocal.TabIndex = 1
		Me.OptLocal.TabStop = True
		Me.OptLocal.Text = "Local or network location"
		'
		'OptCDDVD
		'
		Me.OptCDDVD.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.OptCDDVD.Location = New System.Drawing.Point(21, 57)
		Me.OptCDDVD.Name = "OptCDDVD"
		Me.OptCDDVD.Size = New System.Drawing.Size(172, 18)
		Me.OptCDDVD.TabIndex = 2
		Me.OptCDDVD.Text = "CD/DVD media"
		'
		'txtFilename
		'
		Me.txtFilename.Location = New System.Drawing.Point(101, 9)
		Me.txtFilename.MaxLength = 51
		Me.txtFilename.Name = "txtFilename"
		Me.txtFilename.Size = New System.Drawing.Size(236, 20)
		Me.txtFilename.TabIndex = 0
		Me.txtFilename.Text = ""
		'
		'Label13
		'
		Me.Label13.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label13.Location = New System.Drawing.Point(21, 11)
		Me.Label13.Name = "Label13"
		Me.Label13.Size = New System.Drawing.Size(72, 18)
		Me.Label13.TabIndex = 8
		Me.Label13.Text = "Backup name:"
		Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'Panel4
		'
		Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Panel4.Controls.Add(Me.cmbfilesize)
		Me.Panel4.Controls.Add(Me.cmdbrowse)
		Me.Panel4.Controls.Add(Me.txtLocation)
		Me.Panel4.Controls.Add(Me.Label2)
		Me.Panel4.Controls.Add(Me.Label3)
		Me.Panel4.Controls.Add(Me.ChkSplit)
		Me.Panel4.Location = New System.Drawing.Point(15, 80)
		Me.Panel4.Name = "Panel4"
		Me.Panel4.Size = New System.Drawing.Size(504, 155)
		Me.Panel4.TabIndex = 12
		'
		'cmbfilesize
		'
		Me.cmbfilesize.BackColor = System.Drawing.Color.White
		Me.cmbfilesize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbfilesize.Enabled = False
		Me.cmbfilesize.Items.AddRange(New Object() {"100 MB", "200 MB", "650 MB", "900 MB"})
		Me.cmbfilesize.Location = New System.Drawing.Point(246, 96)
		Me.cmbfilesize.Name = "cmbfilesize"
		Me.cmbfilesize.Size = New System.Drawing.Size(84, 21)
		Me.cmbfilesize.TabIndex = 6
		Me.cmbfilesize.Visible = False
		'
		'cmdbrowse
		'
		Me.cmdbrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdbrowse.Location = New System.Drawing.Point(402, 61)
		Me.cmdbrowse.Name = "cmdbrowse"
		Me.cmdbrowse.Size = New System.Drawing.Size(88, 26)
		Me.cmdbrowse.TabIndex = 4
		Me.cmdbrowse.Text = "&Browse"
		'
		'txtLocation
		'
		Me.txtLocation.BackColor = System.Drawing.Color.White
		Me.txtLocation.Location = New System.Drawing.Point(15, 64)
		Me.txtLocation.Name = "txtLocation"
		Me.txtLocation.ReadOnly = True
		Me.txtLocation.Size = New System.Drawing.Size(379, 20)
		Me.txtLocation.TabIndex = 3
		Me.txtLocation.Text = ""
		'
		'Label2
		'
		Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label2.Location = New System.Drawing.Point(15, 16)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(206, 18)
		Me.Label2.TabIndex = 5
		Me.Label2.Text = "Backup file to local or network location"
		'
		'Label3
		'
		Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label3.Location = New System.Drawing.Point(15, 40)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(106, 18)
		Me.Label3.TabIndex = 6
		Me.Label3.Text = "Backup location:"
		'
		'ChkSplit
		'
		Me.ChkSplit.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.ChkSplit.Location = New System.Drawing.Point(15, 96)
		Me.ChkSplit.Name = "ChkSplit"
		Me.ChkSplit.Size = New System.Drawing.Size(220, 16)
		Me.ChkSplit.TabIndex = 5
		Me.ChkSplit.Text = "Split backup into multiple files of sizes"
		Me.ChkSplit.Visible = False
		'
		'Panel5
		'
		Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Panel5.Controls.Add(Me.cbSpeed)
		Me.Panel5.Controls.Add(Me.cmdsplitCD)
		Me.Panel5.Controls.Add(Me.cmberasetype)
		Me.Panel5.Controls.Add(Me.lblmedia)
		Me.Panel5.Controls.Add(Me.CmbDevicelist)
		Me.Panel5.Controls.Add(Me.Label4)
		Me.Panel5.Controls.Add(Me.Label5)
		Me.Panel5.Controls.Add(Me.chkerasecd)
		Me.Panel5.Controls.Add(Me.Label14)
		Me.Panel5.Controls.Add(Me.chkfinalize)
		Me.Panel5.Controls.Add(Me.Label16)
		Me.Panel5.Location = New System.Drawing.Point(15, 80)
		Me.Panel5.Name = "Panel5"
		Me.Panel5.Size = New System.Drawing.Size(504, 155)
		Me.Panel5.TabIndex = 11
		Me.Panel5.Visible = False
		'
		'cbSpeed
		'
		Me.cbSpeed.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cbSpeed.Location = New System.Drawing.Point(79, 56)
		Me.cbSpeed.Name = "cbSpeed"
		Me.cbSpeed.Size = New System.Drawing.Size(88, 21)
		Me.cbSpeed.TabIndex = 8
		'
		'cmdsplitCD
		'
		Me.cmdsplitCD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmdsplitCD.Items.AddRange(New Object() {"180 MB", "650 MB", "700 MB", "900 MB"})
		Me.cmdsplitCD.Location = New System.Drawing.Point(79, 80)
		Me.cmdsplitCD.Name = "cmdsplitCD"
		Me.cmdsplitCD.Size = New System.Drawing.Size(88, 21)
		Me.cmdsplitCD.TabIndex = 9
		'
		'cmberasetype
		'
		Me.cmberasetype.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmberasetype.Enabled = False
		Me.cmberasetype.Items.AddRange(New Object() {"Quick Erase", "Full Erase"})
		Me.cmberasetype.Location = New System.Drawing.Point(303, 128)
		Me.cmberasetype.Name = "cmberasetype"
		Me.cmberasetype.Size = New System.Drawing.Size(89, 21)
		Me.cmberasetype.TabIndex = 12
		'
		'lblmedia
		'
		Me.lblmedia.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblmedia.Location = New System.Drawing.Point(377, 32)
		Me.lblmedia.Name = "lblmedia"
		Me.lblmedia.Size = New System.Drawing.Size(123, 16)
		Me.lblmedia.TabIndex = 18
		'
		'CmbDevicelist
		'
		Me.CmbDevicelist.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CmbDevicelist.Location = New System.Drawing.Point(79, 32)
		Me.CmbDevicelist.Name = "CmbDevicelist"
		Me.CmbDevicelist.Size = New System.Drawing.Size(290, 21)
		Me.CmbDevicelist.TabIndex = 7
		'
		'Label4
		'
		Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label4.Location = New System.Drawing.Point(5, 8)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(413, 15)
		Me.Label4.TabIndex = 12
		Me.Label4.Text = "Backup file supported to  CD-R, CD-RW, DVD-R, DVD-RW,  DVD+R, DVD+RW"
		'
		'Label5
		'
		Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label5.Location = New System.Drawing.Point(23, 56)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(50, 15)
		Me.Label5.TabIndex = 11
		Me.Label5.Text = "&Burn at:"
		Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'chkerasecd
		'
		Me.chkerasecd.Enabled = False
		Me.chkerasecd.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.chkerasecd.Location = New System.Drawing.Point(5, 128)
		Me.chkerasecd.Name = "chkerasecd"
		Me.chkerasecd.Size = New System.Drawing.Size(290, 16)
		Me.chkerasecd.TabIndex = 11
		Me.chkerasecd.Text = "Erase contents of rewritable CD/DVD before backup"
		'
		'Label14
		'
		Me.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label14.Location = New System.Drawing.Point(23, 32)
		Me.Label14.Name = "Label14"
		Me.Label14.Size = New System.Drawing.Size(50, 15)
		Me.Label14.TabIndex = 14
		Me.Label14.Text = "Drive:"
		Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'chkfinalize
		'
		Me.chkfinalize.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.chkfinalize.Location = New System.Drawing.Point(5, 112)
		Me.chkfinalize.Name = "chkfinalize"
		Me.chkfinalize.Size = New System.Drawing.Size(312, 16)
		Me.chkfinalize.TabIndex = 10
		Me.chkfinalize.Text = "Finalize disk (No further writing to the disk will be possible)"
		'
		'Label16
		'
		Me.Label16.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label16.Location = New System.Drawing.Point(5, 80)
		Me.Label16.Name = "Label16"
		Me.Label16.Size = New System.Drawing.Size(68, 15)
		Me.Label16.TabIndex = 13
		Me.Label16.Text = "Size per disk:"
		Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'tbschedule
		'
		Me.tbschedule.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(200, Byte), Integer))
		Me.tbschedule.Controls.Add(Me.pnlSchedule)
		Me.tbschedule.Location = New System.Drawing.Point(4, 22)
		Me.tbschedule.Name = "tbschedule"
		Me.tbschedule.Size = New System.Drawing.Size(554, 264)
		Me.tbschedule.TabIndex = 2
		Me.tbschedule.Text = "schedule"
		'
		'pnlSchedule
		'
		Me.pnlSchedule.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlSchedule.Controls.Add(Me.Panel7)
		Me.pnlSchedule.Controls.Add(Me.cmbschedule)
		Me.pnlSchedule.Controls.Add(Me.dtstarttime)
		Me.pnlSchedule.Controls.Add(Me.Label11)
		Me.pnlSchedule.Controls.Add(Me.pnlWeekly)
		Me.pnlSchedule.Controls.Add(Me.pnlOnce)
		Me.pnlSchedule.Controls.Add(Me.pnlMonthly)
		Me.pnlSchedule.Location = New System.Drawing.Point(9, 10)
		Me.pnlSchedule.Name = "pnlSchedule"
		Me.pnlSchedule.Size = New System.Drawing.Size(536, 245)
		Me.pnlSchedule.TabIndex = 0
		'
		'Panel7
		'
		Me.Panel7.Controls.Add(Me.optbackupnow)
		Me.Panel7.Controls.Add(Me.optSchedule)
		Me.Panel7.Location = New System.Drawing.Point(32, 14)
		Me.Panel7.Name = "Panel7"
		Me.Panel7.Size = New System.Drawing.Size(156, 54)
		Me.Panel7.TabIndex = 0
		Me.Panel7.TabStop = True
		'
		'optbackupnow
		'
		Me.optbackupnow.Checked = True
		Me.optbackupnow.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.optbackupnow.Location = New System.Drawing.Point(3, 4)
		Me.optbackupnow.Name = "optbackupnow"
		Me.optbackupnow.Size = New System.Drawing.Size(130, 18)
		Me.optbackupnow.TabIndex = 0
		Me.optbackupnow.TabStop = True
		Me.optbackupnow.Text = "&Backup Now"
		'
		'optSchedule
		'
		Me.optSchedule.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.optSchedule.Location = New System.Drawing.Point(3, 32)
		Me.optSchedule.Name = "optSchedule"
		Me.optSchedule.Size = New System.Drawing.Size(147, 18)
		Me.optSchedule.TabIndex = 1
		Me.optSchedule.Text = "&Select Automatic Backup"
		'
		'cmbschedule
		'
		Me.cmbschedule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbschedule.Items.AddRange(New Object() {"Daily", "Weekly", "Monthly", "Once"})
		Me.cmbschedule.Location = New System.Drawing.Point(227, 46)
		Me.cmbschedule.Name = "cmbschedule"
		Me.cmbschedule.Size = New System.Drawing.Size(112, 21)
		Me.cmbschedule.TabIndex = 2
		'
		'dtstarttime
		'
		Me.dtstarttime.Format = System.Windows.Forms.DateTimePickerFormat.Time
		Me.dtstarttime.Location = New System.Drawing.Point(227, 72)
		Me.dtstarttime.Name = "dtstarttime"
		Me.dtstarttime.ShowUpDown = True
		Me.dtstarttime.Size = New System.Drawing.Size(112, 20)
		Me.dtstarttime.TabIndex = 3
		'
		'Label11
		'
		Me.Label11.Location = New System.Drawing.Point(35, 72)
		Me.Label11.Name = "Label11"
		Me.Label11.Size = New System.Drawing.Size(98, 18)
		Me.Label11.TabIndex = 9
		Me.Label11.Text = "Start Time"
		'
		'pnlWeekly
		'
		Me.pnlWeekly.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlWeekly.Controls.Add(Me.chkmonday)
		Me.pnlWeekly.Controls.Add(Me.chktuesday)
		Me.pnlWeekly.Controls.Add(Me.chkwednesday)
		Me.pnlWeekly.Controls.Add(Me.chkthursday)
		Me.pnlWeekly.Controls.Add(Me.chkfriday)
		Me.pnlWeekly.Controls.Add(Me.chksaturday)
		Me.pnlWeekly.Controls.Add(Me.chksunday)
		Me.pnlWeekly.Controls.Add(Me.Label12)
		Me.pnlWeekly.Location = New System.Drawing.Point(14, 110)
		Me.pnlWeekly.Name = "pnlWeekly"
		Me.pnlWeekly.Size = New System.Drawing.Size(506, 116)
		Me.pnlWeekly.TabIndex = 14
		Me.pnlWeekly.Visible = False
		'
		'chkmonday
		'
		Me.chkmonday.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.chkmonday.Location = New System.Drawing.Point(40, 49)
		Me.chkmonday.Name = "chkmonday"
		Me.chkmonday.Size = New System.Drawing.Size(54, 18)
		Me.chkmonday.TabIndex = 4
		Me.chkmonday.Text = "Mon"
		'
		'chktuesday
		'
		Me.chktuesday.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.chktuesday.Location = New System.Drawing.Point(116, 49)
		Me.chktuesday.Name = "chktuesday"
		Me.chktuesday.Size = New System.Drawing.Size(54, 18)
		Me.chktuesday.TabIndex = 5
		Me.chktuesday.TabStop = False
		Me.chktuesday.Text = "Tue"
		'
		'chkwednesday
		'
		Me.chkwednesday.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.chkwednesday.Location = New System.Drawing.Point(192, 49)
		Me.chkwednesday.Name = "chkwednesday"
		Me.chkwednesday.Size = New System.Drawing.Size(54, 18)
		Me.chkwednesday.TabIndex = 6
		Me.chkwednesday.TabStop = False
		Me.chkwednesday.Text = "Wed"
		'
		'chkthursday
		'
		Me.chkthursday.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.chkthursday.Location = New System.Drawing.Point(264, 49)
		Me.chkthursday.Name = "chkthursday"
		Me.chkthursday.Size = New System.Drawing.Size(54, 18)
		Me.chkthursday.TabIndex = 7
		Me.chkthursday.TabStop = False
		Me.chkthursday.Text = "Thu"
		'
		'chkfriday
		'
		Me.chkfriday.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.chkfriday.Location = New System.Drawing.Point(40, 79)
		Me.chkfriday.Name = "chkfriday"
		Me.chkfriday.Size = New System.Drawing.Size(54, 18)
		Me.chkfriday.TabIndex = 8
		Me.chkfriday.TabStop = False
		Me.chkfriday.Text = "Fri"
		'
		'chksaturday
		'
		Me.chksaturday.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.chksaturday.Location = New System.Drawing.Point(116, 79)
		Me.chksaturday.Name = "chksaturday"
		Me.chksaturday.Size = New System.Drawing.Size(54, 18)
		Me.chksaturday.TabIndex = 9
		Me.chksaturday.TabStop = False
		Me.chksaturday.Text = "Sat"
		'
		'chksunday
		'
		Me.chksunday.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.chksunday.Location = New System.Drawing.Point(192, 79)
		Me.chksunday.Name = "chksunday"
		Me.chksunday.Size = New System.Drawing.Size(54, 18)
		Me.chksunday.TabIndex = 10
		Me.chksunday.TabStop = False
		Me.chksunday.Text = "Sun"
		'
		'Label12
		'
		Me.Label12.Location = New System.Drawing.Point(40, 15)
		Me.Label12.Name = "Label12"
		Me.Label12.Size = New System.Drawing.Size(110, 18)
		Me.Label12.TabIndex = 17
		Me.Label12.Text = "Weekly on every"
		Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'pnlOnce
		'
		Me.pnlOnce.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlOnce.Controls.Add(Me.dtdatepick)
		Me.pnlOnce.Controls.Add(Me.Label7)
		Me.pnlOnce.Location = New System.Drawing.Point(14, 110)
		Me.pnlOnce.Name = "pnlOnce"
		Me.pnlOnce.Size = New System.Drawing.Size(506, 116)
		Me.pnlOnce.TabIndex = 14
		Me.pnlOnce.Visible = False
		'
		'dtdatepick
		'
		Me.dtdatepick.Location = New System.Drawing.Point(123, 12)
		Me.dtdatepick.Name = "dtdatepick"
		Me.dtdatepick.Size = New System.Drawing.Size(193, 20)
		Me.dtdatepick.TabIndex = 11
		'
		'Label7
		'
		Me.Label7.Location = New System.Drawing.Point(15, 14)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(104, 18)
		Me.Label7.TabIndex = 2
		Me.Label7.Text = "Weekly on every"
		Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'pnlMonthly
		'
		Me.pnlMonthly.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlMonthly.Controls.Add(Me.Label8)
		Me.pnlMonthly.Controls.Add(Me.Label9)
		Me.pnlMonthly.Controls.Add(Me.cmbdayofmonth)
		Me.pnlMonthly.Location = New System.Drawing.Point(14, 110)
		Me.pnlMonthly.Name = "pnlMonthly"
		Me.pnlMonthly.Size = New System.Drawing.Size(506, 116)
		Me.pnlMonthly.TabIndex = 13
		Me.pnlMonthly.Visible = False
		'
		'Label8
		'
		Me.Label8.Location = New System.Drawing.Point(17, 7)
		Me.Label8.Name = "Label8"
		Me.Label8.Size = New System.Drawing.Size(38, 17)
		Me.Label8.TabIndex = 6
		Me.Label8.Text = "Day"
		Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Label9
		'
		Me.Label9.Location = New System.Drawing.Point(123, 8)
		Me.Label9.Name = "Label9"
		Me.Label9.Size = New System.Drawing.Size(112, 15)
		Me.Label9.TabIndex = 5
		Me.Label9.Text = "of the month"
		Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cmbdayofmonth
		'
		Me.cmbdayofmonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbdayofmonth.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31"})
		Me.cmbdayofmonth.Location = New System.Drawing.Point(57, 5)
		Me.cmbdayofmonth.Name = "cmbdayofmonth"
		Me.cmbdayofmonth.Size = New System.Drawing.Size(62, 21)
		Me.cmbdayofmonth.TabIndex = 12
		'
		'TBRunBackup
		'
		Me.TBRunBackup.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(200, Byte), Integer))
		Me.TBRunBackup.Controls.Add(Me.PicStatusImage)
		Me.TBRunBackup.Controls.Add(Me.lbldevicestat)
		Me.TBRunBackup.Controls.Add(Me.lblmessage)
		Me.TBRunBackup.Controls.Add(Me.lblStatus)
		Me.TBRunBackup.Location = New System.Drawing.Point(4, 22)
		Me.TBRunBackup.Name = "TBRunBackup"
		Me.TBRunBackup.Size = New System.Drawing.Size(554, 264)
		Me.TBRunBackup.TabIndex = 3
		Me.TBRunBackup.Text = "runbackup"
		'
		'PicStatusImage
		'
		Me.PicStatusImage.Location = New System.Drawing.Point(40, 56)
		Me.PicStatusImage.Name = "PicStatusImage"
		Me.PicStatusImage.Size = New System.Drawing.Size(265, 60)
		Me.PicStatusImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.PicStatusImage.TabIndex = 6
		Me.PicStatusImage.TabStop = False
		'
		'lbldevicestat
		'
		Me.lbldevicestat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lbldevicestat.Location = New System.Drawing.Point(38, 178)
		Me.lbldevicestat.Name = "lbldevicestat"
		Me.lbldevicestat.Size = New System.Drawing.Size(358, 18)
		Me.lbldevicestat.TabIndex = 4
		'
		'lblmessage
		'
		Me.lblmessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblmessage.Location = New System.Drawing.Point(38, 156)
		Me.lblmessage.Name = "lblmessage"
		Me.lblmessage.Size = New System.Drawing.Size(448, 18)
		Me.lblmessage.TabIndex = 0
		'
		'lblStatus
		'
		Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblStatus.Location = New System.Drawing.Point(38, 134)
		Me.lblStatus.Name = "lblStatus"
		Me.lblStatus.Size = New System.Drawing.Size(358, 18)
		Me.lblStatus.TabIndex = 0
		'
		'TbRestore
		'
		Me.TbRestore.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(200, Byte), Integer))
		Me.TbRestore.Controls.Add(Me.pnlRestore)
		Me.TbRestore.Location = New System.Drawing.Point(4, 22)
		Me.TbRestore.Name = "TbRestore"
		Me.TbRestore.Size = New System.Drawing.Size(554, 264)
		Me.TbRestore.TabIndex = 4
		Me.TbRestore.Text = "Restore point"
		'
		'pnlRestore
		'
		Me.pnlRestore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlRestore.Controls.Add(Me.OptFileRestore)
		Me.pnlRestore.Controls.Add(Me.OptRestoreCDDvd)
		Me.pnlRestore.Controls.Add(Me.pnlCDRestore)
		Me.pnlRestore.Controls.Add(Me.pnlFileRestore)
		Me.pnlRestore.Location = New System.Drawing.Point(9, 10)
		Me.pnlRestore.Name = "pnlRestore"
		Me.pnlRestore.Size = New System.Drawing.Size(536, 245)
		Me.pnlRestore.TabIndex = 0
		'
		'OptFileRestore
		'
		Me.OptFileRestore.Checked = True
		Me.OptFileRestore.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.OptFileRestore.Location = New System.Drawing.Point(21, 13)
		Me.OptFileRestore.Name = "OptFileRestore"
		Me.OptFileRestore.Size = New System.Drawing.Size(214, 18)
		Me.OptFileRestore.TabIndex = 0
		Me.OptFileRestore.TabStop = True
		Me.OptFileRestore.Text = "Restore from local or network location"
		'
		'OptRestoreCDDvd
		'
		Me.OptRestoreCDDvd.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.OptRestoreCDDvd.Location = New System.Drawing.Point(21, 39)
		Me.OptRestoreCDDvd.Name = "OptRestoreCDDvd"
		Me.OptRestoreCDDvd.Size = New System.Drawing.Size(136, 18)
		Me.OptRestoreCDDvd.TabIndex = 1
		Me.OptRestoreCDDvd.Text = "Restore from CD/DVD"
		'
		'pnlCDRestore
		'
		Me.pnlCDRestore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlCDRestore.Controls.Add(Me.cmbdrivelist)
		Me.pnlCDRestore.Controls.Add(Me.Label10)
		Me.pnlCDRestore.Controls.Add(Me.lblfiledescription)
		Me.pnlCDRestore.Controls.Add(Me.lblfilename)
		Me.pnlCDRestore.Controls.Add(Me.lbldatetime)
		Me.pnlCDRestore.Controls.Add(Me.cmbRestorepoint)
		Me.pnlCDRestore.Controls.Add(Me.Label15)
		Me.pnlCDRestore.Location = New System.Drawing.Point(22, 76)
		Me.pnlCDRestore.Name = "pnlCDRestore"
		Me.pnlCDRestore.Size = New System.Drawing.Size(490, 152)
		Me.pnlCDRestore.TabIndex = 8
		Me.pnlCDRestore.Visible = False
		'
		'cmbdrivelist
		'
		Me.cmbdrivelist.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbdrivelist.Location = New System.Drawing.Point(153, 20)
		Me.cmbdrivelist.Name = "cmbdrivelist"
		Me.cmbdrivelist.Size = New System.Drawing.Size(300, 21)
		Me.cmbdrivelist.TabIndex = 4
		'
		'Label10
		'
		Me.Label10.Location = New System.Drawing.Point(51, 22)
		Me.Label10.Name = "Label10"
		Me.Label10.Size = New System.Drawing.Size(80, 16)
		Me.Label10.TabIndex = 5
		Me.Label10.Text = "Select a drive"
		'
		'lblfiledescription
		'
		Me.lblfiledescription.Location = New System.Drawing.Point(155, 76)
		Me.lblfiledescription.Name = "lblfiledescription"
		Me.lblfiledescription.Size = New System.Drawing.Size(250, 16)
		Me.lblfiledescription.TabIndex = 6
		'
		'lblfilename
		'
		Me.lblfilename.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(200, Byte), Integer))
		Me.lblfilename.Location = New System.Drawing.Point(155, 98)
		Me.lblfilename.Name = "lblfilename"
		Me.lblfilename.Size = New System.Drawing.Size(250, 16)
		Me.lblfilename.TabIndex = 2
		'
		'lbldatetime
		'
		Me.lbldatetime.Location = New System.Drawing.Point(155, 120)
		Me.lbldatetime.Name = "lbldatetime"
		Me.lbldatetime.Size = New System.Drawing.Size(250, 16)
		Me.lbldatetime.TabIndex = 3
		'
		'cmbRestorepoint
		'
		Me.cmbRestorepoint.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbRestorepoint.Location = New System.Drawing.Point(153, 46)
		Me.cmbRestorepoint.Name = "cmbRestorepoint"
		Me.cmbRestorepoint.Size = New System.Drawing.Size(254, 21)
		Me.cmbRestorepoint.TabIndex = 5
		'
		'Label15
		'
		Me.Label15.Location = New System.Drawing.Point(51, 48)
		Me.Label15.Name = "Label15"
		Me.Label15.Size = New System.Drawing.Size(86, 16)
		Me.Label15.TabIndex = 4
		Me.Label15.Text = "Select a backup"
		'
		'pnlFileRestore
		'
		Me.pnlFileRestore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlFileRestore.Controls.Add(Me.lblfiledescription1)
		Me.pnlFileRestore.Controls.Add(Me.lblfilename1)
		Me.pnlFileRestore.Controls.Add(Me.lbldatetime1)
		Me.pnlFileRestore.Controls.Add(Me.txtrestorepath)
		Me.pnlFileRestore.Controls.Add(Me.Button1)
		Me.pnlFileRestore.Controls.Add(Me.Label6)
		Me.pnlFileRestore.Location = New System.Drawing.Point(22, 76)
		Me.pnlFileRestore.Name = "pnlFileRestore"
		Me.pnlFileRestore.Size = New System.Drawing.Size(490, 152)
		Me.pnlFileRestore.TabIndex = 9
		'
		'lblfiledescription1
		'
		Me.lblfiledescription1.Location = New System.Drawing.Point(34, 74)
		Me.lblfiledescription1.Name = "lblfiledescription1"
		Me.lblfiledescription1.Size = New System.Drawing.Size(246, 16)
		Me.lblfiledescription1.TabIndex = 10
		'
		'lblfilename1
		'
		Me.lblfilename1.Location = New System.Drawing.Point(34, 96)
		Me.lblfilename1.Name = "lblfilename1"
		Me.lblfilename1.Size = New System.Drawing.Size(245, 16)
		Me.lblfilename1.TabIndex = 9
		'
		'lbldatetime1
		'
		Me.lbldatetime1.Location = New System.Drawing.Point(34, 118)
		Me.lbldatetime1.Name = "lbldatetime1"
		Me.lbldatetime1.Size = New System.Drawing.Size(245, 16)
		Me.lbldatetime1.TabIndex = 8
		'
		'txtrestorepath
		'
		Me.txtrestorepath.BackColor = System.Drawing.Color.White
		Me.txtrestorepath.Location = New System.Drawing.Point(34, 38)
		Me.txtrestorepath.Name = "txtrestorepath"
		Me.txtrestorepath.ReadOnly = True
		Me.txtrestorepath.Size = New System.Drawing.Size(333, 20)
		Me.txtrestorepath.TabIndex = 2
		Me.txtrestorepath.Text = ""
		'
		'Button1
		'
		Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Button1.Location = New System.Drawing.Point(378, 35)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(74, 26)
		Me.Button1.TabIndex = 3
		Me.Button1.Text = "Browse..."
		'
		'Label6
		'
		Me.Label6.Location = New System.Drawing.Point(34, 16)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(125, 16)
		Me.Label6.TabIndex = 6
		Me.Label6.Text = "Select backup file (.dvf):"
		'
		'Timer1
		'
		Me.Timer1.Interval = 3000
		Me.Timer1.SynchronizingObject = Me
		'
		'MagicCD
		'
		Me.MagicCD.Enabled = True
		Me.MagicCD.Location = New System.Drawing.Point(10, 272)
		Me.MagicCD.Name = "MagicCD"
		Me.MagicCD.OcxState = CType(resources.GetObject("MagicCD.OcxState"), System.Windows.Forms.AxHost.State)
		Me.MagicCD.Size = New System.Drawing.Size(32, 32)
		Me.MagicCD.TabIndex = 4
		'
		'frmbackupWoz
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(208, Byte), Integer), CType(CType(200, Byte), Integer))
		Me.ClientSize = New System.Drawing.Size(554, 311)
		Me.Controls.Add(Me.MagicCD)
		Me.Controls.Add(Me.TBbackup)
		Me.Controls.Add(Me.CmdCancel)
		Me.Controls.Add(Me.cmdNext)
		Me.Controls.Add(Me.cmdback)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmbackupWoz"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Backup/Restore Wizard"
		Me.TBbackup.ResumeLayout(False)
		Me.TBMain.ResumeLayout(False)
		Me.Panel2.ResumeLayout(False)
		Me.LOCALCD.ResumeLayout(False)
		Me.Panel3.ResumeLayout(False)
		Me.Panel4.ResumeLayout(False)
		Me.Panel5.ResumeLayout(False)
		Me.tbschedule.ResumeLayout(False)
		Me.pnlSchedule.ResumeLayout(False)
		Me.Panel7.ResumeLayout(False)
		Me.pnlWeekly.ResumeLayout(False)
		Me.pnlOnce.ResumeLayout(False)
		Me.pnlMonthly.ResumeLayout(False)
		Me.TBRunBackup.ResumeLayout(False)
		Me.TbRestore.ResumeLayout(False)
		Me.pnlRestore.ResumeLayout(False)
		Me.pnlCDRestore.ResumeLayout(False)
		Me.pnlFileRestore.ResumeLayout(False)
		CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.MagicCD, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
#End Region 

    ''' <summary>
    ''' Creates or replaces the scheduled task that runs this program with /SCH under the account
    ''' from frmgetuser, with one trigger from the schedule tab at dtstarttime: daily, weekly on the
    ''' ticked days, monthly on the chosen day or once on the chosen date.
    ''' </summary>
    Private Sub SetScheduleedTask()
        Dim tsk As Task = New ScheduledTasks().CreateTask(Title & " Backup")
        Dim trg As Trigger
        Select Case cmbschedule.SelectedIndex
            Case 1
                Dim days As DaysOfTheWeek
                If chkmonday.Checked Then days = days Or DaysOfTheWeek.Monday
                If chktuesday.Checked Then days = days Or DaysOfTheWeek.Tuesday
                If chkwednesday.Checked Then days = days Or DaysOfTheWeek.Wednesday
                If chkthursday.Checked Then days = days Or DaysOfTheWeek.Thursday
                If chkfriday.Checked Then days = days Or DaysOfTheWeek.Friday
                If chksaturday.Checked Then days = days Or DaysOfTheWeek.Saturday
                If chksunday.Checked Then days = days Or DaysOfTheWeek.Sunday
                trg = New WeeklyTrigger With {.Days = days}
            Case 2
                trg = New MonthlyTrigger With {.Day = CInt(cmbdayofmonth.Text)}
            Case 3
                trg = New RunOnceTrigger
            Case Else
                trg = New DailyTrigger
        End Select
        trg.StartTime = dtdatepick.Value.Date + dtstarttime.Value.TimeOfDay
        tsk.ApplicationName = Application.ExecutablePath
        tsk.Parameters = "/SCH"
        tsk.SetAccountInformation(usrname, strusrpassword)
        tsk.Triggers.Add(trg)
        tsk.Save()
    End Sub
End Class
