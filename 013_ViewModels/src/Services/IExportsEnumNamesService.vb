' Gives display names for four GLExports enums through GetName overloads, and the argument's enum
' type chooses the overload at compile time.
Imports GLExports

Namespace Services
    Public Interface IExportsEnumNamesService

        Function GetName(exportType As GLExports.ExportTypes) As String
        Function GetName(exporterType As GLExports.Exporters.ExporterTypes) As String
        Function GetName(field As GLExports.Times.TimeFields) As String
        Function GetName(field As GLExports.Absences.AbsenceFields) As String

    End Interface
End Namespace
