Imports GLExports.Exporters

''' <summary>
''' One export definition: its name, what it exports (Type), the fields in their output order,
''' the definition file and the exporter that writes the rows.
''' </summary>
Public Class Export
    Public Property Name As String
    Public Property Type As ExportTypes
    Public Property DefinitionFile As String
    Public Property Exporter As IExporter
    Public Property Fields As New List(Of Integer)

    Public Sub AddFields(fields As IEnumerable(Of Integer))
        Me.Fields.AddRange(fields)
    End Sub

    Public Sub RemoveField(field As Integer)
        Fields.Remove(field)
    End Sub

    ''' <summary>
    ''' Swaps the field with its successor and returns the index it ends up at, or -1 when it is
    ''' the last field or not in the list.
    ''' </summary>
    Public Function MoveFieldDown(field As Integer) As Integer
        Dim index = Fields.IndexOf(field)
        If index = -1 OrElse index = Fields.Count - 1 Then Return -1
        Fields(index) = Fields(index + 1)
        Fields(index + 1) = field
        Return index + 1
    End Function

    ''' <summary>
    ''' Swaps the field with its predecessor and returns the index it ends up at, or -1 when it is
    ''' the first field or not in the list.
    ''' </summary>
    Public Function MoveFieldUp(field As Integer) As Integer
        Dim index = Fields.IndexOf(field)
        If index <= 0 Then Return -1
        Fields(index) = Fields(index - 1)
        Fields(index - 1) = field
        Return index - 1
    End Function

    ''' <summary>
    ''' Fetches the rows from the data provider and hands them to the exporter.
    ''' </summary>
    Public Sub Export(dataProvider As IDataProvider, progressListener As ProgressListener)
        Dim data = dataProvider.GetExportData(Me, progressListener)
        Exporter.ExportData(Me, data, progressListener)
    End Sub
End Class
