''' <summary>
''' Shown before a scheduled backup when the database file cannot be renamed, because another
''' program holds it open. OK goes on with the backup.
''' </summary>
Public Class frmStart
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblmessage As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblmessage = New System.Windows.Forms.Label With {.Location = New System.Drawing.Point(12, 12), .Size = New System.Drawing.Size(300, 48),
            .Text = "The database is in use by another program. Close it, then click OK to start the scheduled backup."}
        Me.cmdOK = New System.Windows.Forms.Button With {.Name = "cmdOK", .Text = "OK", .DialogResult = System.Windows.Forms.DialogResult.OK, .Location = New System.Drawing.Point(236, 66), .Size = New System.Drawing.Size(76, 26)}
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblmessage, Me.cmdOK})
        Me.AcceptButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(324, 102)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = Title
    End Sub
End Class
