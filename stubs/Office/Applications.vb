' Stand-in for the Office application objects that the add-in reaches late-bound (Word, Excel,
' PowerPoint; not to be had here): Name, CommandBars, the open documents and the active one. A
' document is a file that was opened; SaveAs writes its content to the new path, which becomes its
' FullName.
Imports Microsoft.Office.Core

Namespace OfficeStandIn

    Public Class Document
        Private content As Byte()
        Public Property FullName As String

        Public Sub New(path As String)
            content = File.ReadAllBytes(path)
            FullName = path
        End Sub

        Public Sub SaveAs(FileName As Object)
            File.WriteAllBytes(CStr(FileName), content)
            FullName = CStr(FileName)
        End Sub
    End Class

    Public Class Documents
        Inherits List(Of Document)

        Public Function Open(FileName As Object) As Document
            Dim doc As New Document(CStr(FileName))
            Add(doc)
            Return doc
        End Function
    End Class

    Public MustInherit Class OfficeApplication
        Public ReadOnly Property CommandBars As CommandBars
        Public ReadOnly Property Name As String
        Protected ReadOnly Property Open As New Documents

        Protected Sub New(name As String)
            Me.Name = name
            CommandBars = New CommandBars(Me, "&New...", "&Open...", "&Close", "&Save", "Save &As...", "Print Pre&view", "&Print...", "E&xit")
        End Sub

        Protected ReadOnly Property Active As Document
            Get
                Return Open.LastOrDefault()
            End Get
        End Property

        ''' <summary>Opens a file as the host's active document.</summary>
        Public Function OpenFile(path As String) As Document
            Return Open.Open(path)
        End Function

        ''' <summary>The application object for a host name ("word", "excel" or "powerpoint").</summary>
        Public Shared Function Create(host As String) As OfficeApplication
            Select Case host.ToLowerInvariant()
                Case "word" : Return New WordApplication()
                Case "excel" : Return New ExcelApplication()
                Case "powerpoint" : Return New PowerPointApplication()
            End Select
            Throw New ArgumentException("Unknown host " & host)
        End Function
    End Class

    Public Class WordApplication
        Inherits OfficeApplication

        Public Sub New()
            MyBase.New("Microsoft Word")
        End Sub

        Public ReadOnly Property Documents As Documents
            Get
                Return Open
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As Document
            Get
                Return Active
            End Get
        End Property
    End Class

    Public Class ExcelApplication
        Inherits OfficeApplication

        Public Sub New()
            MyBase.New("Microsoft Excel")
        End Sub

        Public ReadOnly Property Workbooks As Documents
            Get
                Return Open
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Document
            Get
                Return Active
            End Get
        End Property
    End Class

    Public Class PowerPointApplication
        Inherits OfficeApplication

        Public Sub New()
            MyBase.New("Microsoft PowerPoint")
        End Sub

        Public ReadOnly Property Presentations As Documents
            Get
                Return Open
            End Get
        End Property

        Public ReadOnly Property ActivePresentation As Document
            Get
                Return Active
            End Get
        End Property
    End Class

End Namespace
