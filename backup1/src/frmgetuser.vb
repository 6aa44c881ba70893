''' <summary>
''' Asks for the account (user name and password) that the scheduled backup runs under.
''' </summary>
Public Class frmgetuser
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent creates each of these fields, and showForm reads txtUser and txtPassword
    ''' after ShowDialog returns, when the closed modal form is hidden but not yet disposed.
    ''' </summary>
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblUser = New System.Windows.Forms.Label With {.Text = "User name", .Location = New System.Drawing.Point(12, 15), .Size = New System.Drawing.Size(80, 16)}
        Me.txtUser = New System.Windows.Forms.TextBox With {.Name = "txtUser", .Text = Environment.UserName, .Location = New System.Drawing.Point(96, 12), .Size = New System.Drawing.Size(180, 20)}
        Me.lblPassword = New System.Windows.Forms.Label With {.Text = "Password", .Location = New System.Drawing.Point(12, 43), .Size = New System.Drawing.Size(80, 16)}
        Me.txtPassword = New System.Windows.Forms.TextBox With {.Name = "txtPassword", .PasswordChar = "*"c, .Location = New System.Drawing.Point(96, 40), .Size = New System.Drawing.Size(180, 20)}
        Me.cmdOK = New System.Windows.Forms.Button With {.Name = "cmdOK", .Text = "OK", .DialogResult = System.Windows.Forms.DialogResult.OK, .Location = New System.Drawing.Point(120, 72), .Size = New System.Drawing.Size(76, 26)}
        Me.cmdCancel = New System.Windows.Forms.Button With {.Name = "cmdCancel", .Text = "Cancel", .DialogResult = System.Windows.Forms.DialogResult.Cancel, .Location = New System.Drawing.Point(200, 72), .Size = New System.Drawing.Size(76, 26)}
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblUser, Me.txtUser, Me.lblPassword, Me.txtPassword, Me.cmdOK, Me.cmdCancel})
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(290, 108)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Run scheduled backup as"
    End Sub

    ''' <summary>
    ''' Shows the dialog over owner and returns "user,password"; "" when it is cancelled.
    ''' </summary>
    Public Function showForm(ByVal owner As System.Windows.Forms.IWin32Window) As String
        ' cmdOK carries DialogResult.OK and is the AcceptButton, so clicking it or pressing Enter
        ' returns OK; Cancel, Escape or closing the window falls through to "".
        If Me.ShowDialog(owner) = System.Windows.Forms.DialogResult.OK Then
            ' For example, user backupuser and password secret give "backupuser,secret".
            Return txtUser.Text & "," & txtPassword.Text
        End If
        Return ""
    End Function
End Class
