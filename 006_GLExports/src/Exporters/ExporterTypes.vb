' Output formats an exporter can declare; only CSV exists here.
Namespace Exporters
    Public Enum ExporterTypes
        CSV
    End Enum
End Namespace
