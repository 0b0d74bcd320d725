''' <summary>
''' Standalone record with no navigation properties: it stores Layout text as a String under a
''' ProgId and RowUID, plus a Storno Boolean flag.
''' </summary>
Public Class Layouts
    Public Property LayoutUID As Guid
    Public Property ProgId As Integer
    Public Property Bezeichnung As String
    Public Property Layout As String
    Public Property RowUID As Guid
    Public Property Storno As Boolean

End Class
