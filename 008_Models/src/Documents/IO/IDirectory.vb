' Describes a directory node by its name, backend type, existence, navigation value and depth
' level, and lists its subdirectories. Directories can also be queried with a predicate,
' optionally limited to a given depth.
Imports System.Linq.Expressions

Namespace Documents.IO
Public Interface IDirectory
    ReadOnly Property Name() As String
    ReadOnly Property Typ() As Documents.IO.DirectoryTyp
    ReadOnly Property Exists() As Boolean
    ReadOnly Property NavigationValue() As String
    ReadOnly Property DepthLevel() As Integer
    ReadOnly Property Subdirectories() As IEnumerable(Of IDirectory)

    Function QueryDirectories(ByVal predicate As Func(Of IDirectory, Boolean)) As IQueryable(Of IDirectory)
    Function QueryDirectories(ByVal predicate As Func(Of IDirectory, Boolean), depth As Integer) As IQueryable(Of IDirectory)
End Interface
End Namespace
