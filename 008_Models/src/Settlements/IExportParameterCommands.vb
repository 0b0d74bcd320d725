' Export steps that each return a Boolean, plus a file name builder. Export receives settlements,
' model results and export options keyed by Guid, and returns a Boolean.
Namespace Settlements

    Public Interface IExportParameterCommands

        Function DefineDelimiters() As Boolean
        Function CreateDefinitionFile() As Boolean
        Function CreateHeader() As Boolean
        Function CreateFileName() As String
        Function Export(ByVal settlements As IEnumerable(Of Settlement), ByVal modelResults As IEnumerable(Of ModelResult), ByVal exportOptions As Dictionary(Of Guid, ModelExportOptions)) As Boolean

    End Interface

End Namespace
