Imports System.IO
Imports System.Text
Imports GLExports
Imports GLExports.Exporters

Namespace Exports
    ''' <summary>
    ''' Writes the rows of an export as semicolon separated lines into a .csv file beside the
    ''' export's definition file (or named after the export when it has none). A value holding a
    ''' semicolon, a quote or a line break is quoted.
    ''' </summary>
    Public Class CsvExporter
        Implements IExporter

        Public ReadOnly Property Type As ExporterTypes Implements IExporter.Type
            Get
                Return ExporterTypes.CSV
            End Get
        End Property

        Private Shared Function GetFileName(definition As Export) As String
            Return Path.ChangeExtension(If(String.IsNullOrWhiteSpace(definition.DefinitionFile), definition.Name, definition.DefinitionFile), ".csv")
        End Function

        Public Sub ExportData(definition As Export, data As List(Of List(Of String)), Optional progressListener As ProgressListener = Nothing) Implements IExporter.ExportData
            Dim lines As New List(Of String)(data.Count)
            For Each row In data
                lines.Add(String.Join(";", row.Select(AddressOf Quote)))
                progressListener?.Invoke(ExportSteps.CreatingExportFile, lines.Count, data.Count)
            Next
            File.WriteAllLines(GetFileName(definition), lines, Encoding.UTF8)
            progressListener?.Invoke(ExportSteps.WritingFile, data.Count, data.Count)
        End Sub

        Private Shared Function Quote(value As String) As String
            If value Is Nothing OrElse value.IndexOfAny({";"c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return value
            Return """" & value.Replace("""", """""") & """"
        End Function

    End Class
End Namespace
