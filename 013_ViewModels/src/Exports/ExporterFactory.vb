Imports GLExports.Exporters

Namespace Exports
    ''' <summary>
    ''' Makes the exporter of an exporter type.
    ''' </summary>
    Public Class ExporterFactory

        Public Shared Function GetExporterForType(type As ExporterTypes) As IExporter
            Select Case type
                Case ExporterTypes.CSV : Return New CsvExporter()
                ' CSV is the only type with an exporter; a new one is made on each call. Any other
                ' type throws, carrying the rejected value.
                Case Else : Throw New ArgumentOutOfRangeException(NameOf(type), type, Nothing)
            End Select
        End Function

    End Class
End Namespace
