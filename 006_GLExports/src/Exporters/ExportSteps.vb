' Stages of an export that progress listeners get told about.
Namespace Exporters
    Public Enum ExportSteps
        CreatingExportData
        CreatingExportFile
        WritingFile
    End Enum
End Namespace
