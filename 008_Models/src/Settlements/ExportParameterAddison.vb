' Exports settlement model results as a semicolon-delimited wage-movement file, together with an
' ini definition file that names the separator. The constructor fixes the delimiter, decimal and
' date settings through DefineDelimiters. Export then creates the output folder, writes the
' definition file and walks the settlements. For each settlement it appends one line per matching
' model result to a shared buffer and saves the buffers only after every settlement has succeeded.
' The inherited settings (FieldDelimiter, ClientNumber, Year, Month, OutputFolder,
' UseExternalEmployeeIds) are shared state that every step reads. The absence path appends
' nothing, so its buffer stays empty.
Imports System.IO
Imports System.Text
Imports ExtensionMethods

Namespace Settlements

    Public Class ExportParameterAddison
        Inherits ExportParameter
        Implements IExportParameterCommands

#Region "Constructor"

        Public Sub New()

            ' DefineDelimiters always returns True as written, so this throw is reached only if
            ' that method is changed to report failure.
            If DefineDelimiters() = False Then
                Throw New Exception("Error defining delimiters.")
            End If

            ExportFormat = ExportFormatEnum.Addison
            CostCenterIdSupported = False
            CostUnitIdSupported = False
        End Sub

        Public Function DefineDelimiters() As Boolean Implements IExportParameterCommands.DefineDelimiters
            ' Fields
            FieldDelimiters = {DelimiterEnum.Semicolon}.ToList()
            ' Each delimiter list has exactly one entry, so First picks that entry.
            ' OtherFieldDelimiter holds the character form of the same semicolon.
            FieldDelimiter = FieldDelimiters.First()
            OtherFieldDelimiter = GetChar(FieldDelimiters.First())
            ' Records
            RecordDelimiters = {DelimiterEnum.EnterReturn}.ToList()
            RecordDelimiter = RecordDelimiters.First
            ' Text
            TextDelimiters = {DelimiterEnum.DoubleQuote}.ToList()
            TextDelimiter = TextDelimiters.First
            ' Other settings
            CommentsAllowed = False
            CommentChar = GetChar(DelimiterEnum.None)
            ' Decimal comma and dot-separated date parts are set here for the inherited field
            ' formatting used by the AppendField calls below.
            DecimalPointDelimiter = GetChar(DelimiterEnum.Comma)
            DatePartDelimiter = GetChar(DelimiterEnum.Dot)
            RemoveApostrophe = True
            FullDateFormat = DateFormatEnum.FormatDDMMYYYY

            Return True
        End Function

#End Region

#Region "Methods"

        Public Overloads Function CreateFileName() As String Implements IExportParameterCommands.CreateFileName
            Return String.Empty
        End Function

        Private Function CreateWageTypesFileName() As String
            Return "imp_lbw.txt"
        End Function

        Private Function CreateAbsencesFileName() As String
            Return String.Empty
        End Function

        Public Function CreateDefinitionFile() As Boolean Implements IExportParameterCommands.CreateDefinitionFile

            Dim definition = New StringBuilder
            definition.AppendLine("[Steuerung]")
            definition.AppendLine()
            definition.AppendLine("Decs =Import von Lohnbewegungen")
            ' The separator is read from FieldDelimiter, so this must run after DefineDelimiters
            ' or the ini file would name a different separator than the data file uses.
            definition.AppendLine($"Seperator = {GetChar(FieldDelimiter)}")
            definition.AppendLine("Fixed = 0")
            ' The name is fixed, and the False argument means the file is overwritten rather than
            ' appended on every export.
            Dim filename = Path.Combine(OutputFolder, "Imp_LBW.ini")
            Using stream As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(filename, False, ConfigurationFileEncoding)
                stream.WriteLine(definition.ToString)
                stream.Close()
            End Using

            Return True
        End Function

        ''' <summary>
        ''' CreateHeader writes nothing and returns True. The wage file therefore has no header
        ''' line, and Export's failure check on it never fires.
        ''' </summary>
        Public Function CreateHeader() As Boolean Implements IExportParameterCommands.CreateHeader
            Try
                Return True

            Catch ex As Exception
                Throw ex
            End Try
        End Function

#End Region

#Region "Export"

        Public Function Export(ByVal settlements As IEnumerable(Of Settlement),
                               ByVal modelResults As IEnumerable(Of ModelResult),
                               ByVal exportOptions As Dictionary(Of Guid, ModelExportOptions)) As Boolean Implements IExportParameterCommands.Export

            ' The folder is created before the definition file is written into OutputFolder.
            CreateOutputFolder()
            Dim fileNameAbsences = GetFullFileName(CreateAbsencesFileName)
            Dim fileNameWageTypes = GetFullFileName(CreateWageTypesFileName)

            If CreateDefinitionFile() = False Then
                Throw New Exception("Definition file could not be created.")
            End If
            If CreateHeader() = False Then
                Throw New Exception("Header could not be created.")
            End If

            Dim linesAbsences = New StringBuilder
            Dim linesWageTypes = New StringBuilder
            ' Each settlement runs absences first and then wage types. A False result or an
            ' exception is rethrown with the employee's name, which aborts the whole export before
            ' any data file is saved.
            For Each settlement In settlements
                Try
                    If ExportAbsences(settlement, modelResults, linesAbsences) = False Then
                        Throw New Exception($"Error while exporting absence data {settlement.EmployeeFirstName} {settlement.EmployeeLastName}")
                    End If
                Catch ex As Exception
                    Throw New Exception($"Error while exporting absence data {settlement.EmployeeFirstName} {settlement.EmployeeLastName}", ex)
                End Try
                Try
                    If ExportWageTypes(settlement, modelResults, linesWageTypes) = False Then
                        Throw New Exception($"Error while exporting wage type data {settlement.EmployeeFirstName} {settlement.EmployeeLastName}")
                    End If
                Catch ex As Exception
                    Throw New Exception($"Error while exporting wage type data {settlement.EmployeeFirstName} {settlement.EmployeeLastName}", ex)
                End Try

            Next

            ' Both data files are written only after all settlements have been processed, so a
            ' failure partway through leaves no partial data file from this run.
            Save(fileNameAbsences, linesAbsences, DataFileEncoding)
            Save(fileNameWageTypes, linesWageTypes, DataFileEncoding)

            Return True

        End Function

        Private Function ExportAbsences(ByVal settlement As Settlement,
                                        ByVal modelResults As IEnumerable(Of ModelResult),
                                        ByVal linesAbsences As StringBuilder) As Boolean

            Return True

        End Function

        Private Function ExportWageTypes(ByVal settlement As Settlement,
                                         ByVal modelResults As IEnumerable(Of ModelResult),
                                         ByVal linesWageTypes As StringBuilder) As Boolean

            ' The filter keeps only results from the settlement's own batch and employment.
            ' Ordering by ModelSortId and then ModelName makes the line order repeatable across
            ' runs.
            Dim result = modelResults.Where(Function(m) m.BatchId = settlement.BatchId AndAlso m.EmploymentId = settlement.EmploymentId) _
                               .OrderBy(Function(m) m.ModelSortId).ThenBy(Function(m) m.ModelName).Select(Function(m) m)

            ' CInt below needs a numeric client number. The check runs once per settlement, even
            ' one with no matching results.
            If Not IsNumeric(ClientNumber) Then
                Throw New InvalidCastException("Die Mandatennummer muss bei Addison-Exporten numerisch sein!")
            End If

            For Each row In result

                ' Each line has 14 fields: client, employee id, wage type key, cost center, cost
                ' unit, an empty field, period, factor, four empty fields and value. The line ends
                ' with a trailing semicolon before the line break.
                linesWageTypes.Append(AppendField(CInt(ClientNumber)))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.Append(AppendField(GetEmployeeId(settlement)))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.Append(AppendField(row.ModelWageTypeKey))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.Append(AppendField(row.CostcenterId))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.Append(AppendField(row.CostUnitId))
                linesWageTypes.Append(GetChar(FieldDelimiter))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' The day is fixed to 1, so only the inherited Year and Month matter. An invalid
                ' month such as 13 makes the DateTime constructor throw
                ' ArgumentOutOfRangeException, which Export wraps with the employee's name.
                linesWageTypes.Append(AppendField(New DateTime(Year, Month, 1), ExportParameter.DateFormatEnum.Format00MMYYYY))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.Append(AppendField(CDbl(row.Factor)))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.Append(GetChar(FieldDelimiter))
                linesWageTypes.Append(GetChar(FieldDelimiter))
                linesWageTypes.Append(GetChar(FieldDelimiter))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.Append(AppendField(Convert.ToDouble(row.Value)))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.AppendLine()
            Next

            Return True

        End Function

        Private Function GetEmployeeId(ByVal data As Settlement) As Integer
            ' With external ids enabled, a non-numeric EmployeeExternalId makes CInt throw
            ' InvalidCastException. Export then reports it as a wage type error for that employee.
            Return If(UseExternalEmployeeIds, CInt(data.EmployeeExternalId), data.EmployeeId)
        End Function

#End Region

    End Class

End Namespace
