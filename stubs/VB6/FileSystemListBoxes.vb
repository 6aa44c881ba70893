' Stand-in for DirListBox and FileListBox of the VB6 compatibility library
' (Microsoft.VisualBasic.Compatibility.VB6), which is not to be had here. Setting Path fills the
' list, sorted by name: the full paths of the folder's subfolders, joined with "\" as on Windows,
' or the names of its files that match Pattern. DirListCount and DirList follow the items.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Class DirListBox
        Inherits ListBox

        Private folder As String

        Public Property Path As String
            Get
                Return folder
            End Get
            Set(value As String)
                folder = value
                Items.Clear()
                For Each d In New DirectoryInfo(value).GetDirectories().OrderBy(Function(x) x.Name, StringComparer.OrdinalIgnoreCase)
                    Items.Add(value.TrimEnd("\"c) & "\" & d.Name)
                Next
            End Set
        End Property

        Public ReadOnly Property DirListCount As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>The subfolder at index; -1 is the folder itself.</summary>
        Public ReadOnly Property DirList(index As Integer) As String
            Get
                Return If(index = -1, folder, CStr(Items(index)))
            End Get
        End Property
    End Class

    Public Class FileListBox
        Inherits ListBox

        Private folder As String
        Public Property Pattern As String = "*.*"

        Public Property Path As String
            Get
                Return folder
            End Get
            Set(value As String)
                folder = value
                Items.Clear()
                Dim filter = If(Pattern = "*.*", "*", Pattern)
                For Each f In New DirectoryInfo(value).GetFiles(filter).OrderBy(Function(x) x.Name, StringComparer.OrdinalIgnoreCase)
                    Items.Add(f.Name)
                Next
            End Set
        End Property
    End Class

End Namespace
