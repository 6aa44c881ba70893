' Stand-in for Office's command bars (Microsoft.Office.Core, no Office here): the members that the
' add-in calls, early-bound and late-bound. A bar's controls are a list; the "File" bar and the
' File menu of the "Menu Bar" hold the same controls, and Reset brings back the built-in ones.
Namespace Microsoft.Office.Core

    Public Enum MsoButtonStyle
        msoButtonAutomatic = 0
        msoButtonIcon = 1
        msoButtonCaption = 2
        msoButtonIconAndCaption = 3
    End Enum

    Public Delegate Sub _CommandBarButtonEvents_ClickEventHandler(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

    Public Class CommandBarControl
        Friend Parent As CommandBarControls
        Public Property Caption As String
        Public Property Tag As String
        Public Property OnAction As String
        Public Property Visible As Boolean = True
        Public Property BuiltIn As Boolean

        ''' <summary>The controls of a popup control (a menu); Nothing for a button.</summary>
        Public Property Controls As CommandBarControls

        Public Sub Delete()
            Parent.Remove(Me)
        End Sub

        ''' <summary>Moves the control before the one at position Before (1-based) of its bar.</summary>
        Public Sub Move(Optional Bar As Object = Nothing, Optional Before As Object = Nothing)
            Parent.Remove(Me)
            Parent.Insert(Math.Min(CInt(Before) - 1, Parent.Count), Me)
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Property Style As MsoButtonStyle
        Public Event Click As _CommandBarButtonEvents_ClickEventHandler

        ''' <summary>What the host does when the user clicks the button.</summary>
        Public Sub Execute()
            Dim cancel As Boolean
            RaiseEvent Click(Me, cancel)
        End Sub
    End Class

    Public Class CommandBarControls
        Private ReadOnly items As New List(Of CommandBarControl)
        Private ReadOnly builtIns As New List(Of CommandBarControl)

        Public Sub New(ParamArray builtInCaptions() As String)
            For Each caption In builtInCaptions
                builtIns.Add(New CommandBarButton With {.Caption = caption, .BuiltIn = True, .Parent = Me})
            Next
            Reset()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        ''' <summary>By position (1-based) or by caption.</summary>
        Default Public ReadOnly Property Item(index As Object) As CommandBarControl
            Get
                If TypeOf index Is String Then
                    Dim found = items.FirstOrDefault(Function(c) c.Caption = CStr(index))
                    If found Is Nothing Then Throw New ArgumentException("No control " & CStr(index))
                    Return found
                End If
                Return items(CInt(index) - 1)
            End Get
        End Property

        ''' <summary>Adds a button (type 1) or a popup (type 10) at the end, or before the 1-based position Before.</summary>
        Public Function Add(Optional Type As Object = 1, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing,
                            Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
            Dim control As CommandBarControl = If(CInt(Type) = 10, New CommandBarControl With {.Controls = New CommandBarControls()}, New CommandBarButton())
            control.Parent = Me
            items.Insert(If(Before Is Nothing, items.Count, CInt(Before) - 1), control)
            Return control
        End Function

        Friend Sub Remove(control As CommandBarControl)
            items.Remove(control)
        End Sub

        Friend Sub Insert(index As Integer, control As CommandBarControl)
            items.Insert(index, control)
        End Sub

        Friend Sub Reset()
            items.Clear()
            items.AddRange(builtIns)
            For Each c In builtIns.Where(Function(x) x.Controls IsNot Nothing)
                c.Controls.Reset()
            Next
        End Sub

        Friend Sub AddBuiltIn(control As CommandBarControl)
            control.Parent = Me
            control.BuiltIn = True
            builtIns.Add(control)
            Reset()
        End Sub

        Public Function Captions() As String()
            Return items.Select(Function(c) c.Caption).ToArray()
        End Function
    End Class

    Public Class CommandBar
        Public Property Name As String
        Public Property Application As Object
        Public Property Controls As CommandBarControls

        Public Sub Reset()
            Controls.Reset()
        End Sub
    End Class

    ''' <summary>The host's bars: "Menu Bar", whose File menu holds the controls of the "File" bar.</summary>
    Public Class CommandBars
        Private ReadOnly bars As New List(Of CommandBar)

        Public Sub New(application As Object, ParamArray fileCaptions() As String)
            Dim file As New CommandBarControls(fileCaptions)
            Dim menu As New CommandBarControls()
            menu.AddBuiltIn(New CommandBarControl With {.Caption = "File", .Controls = file})
            bars.Add(New CommandBar With {.Name = "Menu Bar", .Application = application, .Controls = menu})
            bars.Add(New CommandBar With {.Name = "File", .Application = application, .Controls = file})
        End Sub

        Default Public ReadOnly Property Item(index As Object) As CommandBar
            Get
                Return bars.First(Function(b) b.Name = CStr(index))
            End Get
        End Property
    End Class

End Namespace
