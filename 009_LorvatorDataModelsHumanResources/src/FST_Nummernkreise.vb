''' <summary>
''' Number range from NummernVon to NummernBis with an integer Zuordnung, export settings (fixed
''' length flag, prefix, suffix) and a Storno flag; it has no navigation properties.
''' </summary>
Public Class FST_Nummernkreise
    'key
    Public Property NummernkreisUID As System.Guid
    'scalar properties
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property NummernVon As Integer
    Public Property NummernBis As Integer
    Public Property Zuordnung As Integer
    Public Property ExportFixeLänge As Boolean
    Public Property ExportPräfix As String
    Public Property ExportSuffix As String
    Public Property Storno As Boolean
End Class
