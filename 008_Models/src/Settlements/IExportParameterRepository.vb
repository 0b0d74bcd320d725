' Contract for the single export parameter object, fetched without arguments. It declares its own
' SaveChanges, which the other Settlements repositories do not.
Namespace Settlements

    Public Interface IExportParameterRepository

        Sub Add(ByVal exportParameter As ExportParameter)
        Sub Delete(ByVal exportParameter As ExportParameter)
        Sub MarkAsChanged(ByVal exportParameter As ExportParameter)

        Function GetExportParameter() As ExportParameter
        Sub ClearChanges()
        Sub SaveChanges()


    End Interface

End Namespace
