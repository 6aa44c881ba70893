Imports System.Reflection

''' <summary>
''' Test helper: answers the modal dialogs that the code under test opens on this thread. Each
''' message box is recorded as "caption: text" and answered with the next button text of the
''' queue ("OK" when the queue is empty); any other form is handed to OnForm once, from its
''' message loop.
''' </summary>
Public Class ModalDialogs
    Implements IDisposable

    Public ReadOnly Seen As New List(Of String)
    Public OnForm As Action(Of Form)
    Private ReadOnly answers As New Queue(Of String)
    Private ReadOnly handled As New HashSet(Of Form)
    Private WithEvents timer As New Timer With {.Interval = 50}

    Public Sub New(ParamArray buttons() As String)
        For Each b As String In buttons
            answers.Enqueue(b)
        Next
        timer.Start()
    End Sub

    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Visible OrElse handled.Contains(f) Then Continue For
            handled.Add(f)
            If f.GetType().Name = "MessageBoxForm" Then
                Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
                Seen.Add(f.Text & ": " & CStr(f.GetType().GetField("msgbox_text", flags).GetValue(f)))
                Dim answer As String = If(answers.Count > 0, answers.Dequeue(), "OK")
                Dim buttons = CType(f.GetType().GetField("buttons", flags).GetValue(f), Button())
                buttons.First(Function(b) b IsNot Nothing AndAlso b.Text.Replace("&", "") = answer).PerformClick()
            ElseIf OnForm IsNot Nothing Then
                ' Run from the form's own message loop, so that this timer answers what it opens.
                f.BeginInvoke(OnForm, f)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub

    ''' <summary>In a form's repository tree (tvfolder), expands down the given node texts and selects the last.</summary>
    Public Shared Sub SelectNode(f As Form, nodePath As String())
        Dim tree = CType(f.Controls.Find("tvfolder", True)(0), TreeView)
        Dim node = tree.Nodes(0)
        For Each caption In nodePath
            node.Expand()
            node = node.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = caption)
        Next
        tree.SelectedNode = node
    End Sub
End Class
