' Produces a Lexware wage data CSV for one payroll month. DefineDelimiters sets tab-separated
' fields, double-quoted text, comma decimals and dot date parts. CreateHeader fills the shared
' buffer with one row of column names. Export copies that header into a fresh builder, appends one
' row per matching model result for every settlement, and saves it as the Lohndaten file. The
' seven header names and the seven values written per row must stay in the same order.
Imports System.Text

Namespace Settlements

    Public Class ExportParameterLexware
        Inherits ExportParameter
        Implements IExportParameterCommands
        '
        ' Die Daten/Erklärungen beziehen sich auf K:\Doc-HR\Lexware\
        '
        Sub New()
            ' Construction throws if DefineDelimiters reports False.
            If Not DefineDelimiters() Then Throw New Exception("Error defining delimiters.")

            ExportFormat = ExportFormatEnum.Lexware

            CostCenterIdSupported = False
            CostUnitIdSupported = False

        End Sub

        ''' <summary>
        ''' After CreateHeader this holds only the header row; Export copies it instead of appending
        ''' to it.
        ''' </summary>
        Private _lines As New Text.StringBuilder

        ''' <summary>
        ''' Column names of the header row; their order must match the seven values written for each
        ''' wage type row.
        ''' </summary>
        Private _fields As List(Of String) = New List(Of String) From {"Jahr", "Monat", "Personalnummer", "Lohnartnummer", "Wert", "Stundensatz", "Währung"}

#Region "Delimiters"

        Function DefineDelimiters() As Boolean Implements IExportParameterCommands.DefineDelimiters

            FieldDelimiters = New List(Of DelimiterEnum) From {
                DelimiterEnum.Tabulator, DelimiterEnum.Semicolon, DelimiterEnum.Comma, DelimiterEnum.Space, DelimiterEnum.Other
            }
            ' Tabulator is the first entry and therefore the default field delimiter.
            FieldDelimiter = FieldDelimiters.First
            OtherFieldDelimiter = GetChar(FieldDelimiters.First)

            ' CrLf mit festem Zeichen
            RecordDelimiters = New List(Of DelimiterEnum) From {DelimiterEnum.EnterReturn}
            RecordDelimiter = RecordDelimiters.First

            ' Zeichen um Text
            TextDelimiters = New List(Of DelimiterEnum) From {
                DelimiterEnum.DoubleQuote, DelimiterEnum.Quote, DelimiterEnum.None
            }
            TextDelimiter = TextDelimiters.First

            CommentsAllowed = False
            CommentChar = GetChar(DelimiterEnum.None)

            DecimalPointDelimiter = GetChar(DelimiterEnum.Comma)
            DatePartDelimiter = GetChar(DelimiterEnum.Dot)
            RemoveApostrophe = True

            FullDateFormat = DateFormatEnum.FormatDDMMYYYY
            ' Month-year and year formats use zero placeholders here, unlike the 01 placeholders
            ' of the LODAS export.
            MonthYearFormat = DateFormatEnum.Format00MMYYYY
            YearFormat = DateFormatEnum.Format0000YYYY

            Return True
        End Function

#End Region

#Region "File"

        Function CreateFileName() As String Implements IExportParameterCommands.CreateFileName
            ' Base name without extension; the two helpers below add a suffix and .csv, so Month 3
            ' ends in _03_Lohndaten.csv.
            Return String.Format("Lexware_{0:0000}_{1:00}", Year, Month)
        End Function
        Private Function CreateWageTypesFileName() As String
            Return String.Format("{0}_Lohndaten.csv", CreateFileName)
        End Function

        Private Function CreateAbsencesFileName() As String
            Return String.Format("{0}_Fehlzeiten.csv", CreateFileName)
        End Function

        Function CreateDefinitionFile() As Boolean Implements IExportParameterCommands.CreateDefinitionFile
            Try

                Return True
            Catch ex As Exception
                Throw ex
            End Try
        End Function


        Function CreateHeader() As Boolean Implements IExportParameterCommands.CreateHeader
            Try

                ' Clearing first keeps repeated calls from duplicating the header row.
                _lines.Clear()

                For Each field As String In _fields
                    ' The last name gets the None character instead of the field delimiter, so no
                    ' delimiter trails the row. The Is test compares references and matches
                    ' because each name comes from the same list.
                    _lines.Append(String.Format("{0}{1}", field, If(field Is _fields.Last, GetChar(DelimiterEnum.None), GetChar(FieldDelimiter))))
                Next
                _lines.AppendLine()

                Return True

            Catch ex As Exception
                Throw ex
            End Try
        End Function

#End Region

#Region "Export"

        Function Export(settlements As IEnumerable(Of Settlement), modelResults As IEnumerable(Of ModelResult), exportOptions As Dictionary(Of Guid, ModelExportOptions)) As Boolean Implements IExportParameterCommands.Export

            CreateOutputFolder()

            Dim fileNameAbsences As String = GetFullFileName(CreateAbsencesFileName())
            Dim fileNameWageTypes As String = GetFullFileName(CreateWageTypesFileName())

            If Not CreateDefinitionFile() Then Throw New Exception("Definition file could not be created.")
            If Not CreateHeader() Then Throw New Exception("Header could not be created.")

            ' Copying the header leaves _lines unchanged for later calls.
            Dim linesWageTypes As New StringBuilder(_lines.ToString())

            For Each settlement In settlements

                Try

                    ' A False result or an exception from the helper becomes an exception naming
                    ' the employee, with the original kept as inner exception.
                    If Not ExportWageTypes(settlement, modelResults, linesWageTypes) Then Throw New Exception(String.Format("Error while exporting wage type data {0} {1}", settlement.EmployeeFirstName, settlement.EmployeeLastName))

                Catch ex As Exception
                    Throw New Exception(String.Format("Error while exporting wage type data {0} {1}", settlement.EmployeeFirstName, settlement.EmployeeLastName), ex)
                End Try

            Next

            ' Only the wage data file is saved, in one write after all settlements.
            Save(fileNameWageTypes, linesWageTypes, DataFileEncoding)

            Return True

        End Function

        Private Function ExportAbsences(settlement As Settlement, modelResults As IEnumerable(Of ModelResult), linesAbsences As Text.StringBuilder) As Boolean

            Return True
        End Function

        Private Function ExportWageTypes(settlement As Settlement, modelResults As IEnumerable(Of ModelResult), linesWageTypes As Text.StringBuilder) As Boolean

            ' Export Wagetypes
            For Each modelResult As ModelResult In From m As ModelResult In modelResults
                                                   Where m.BatchId = settlement.BatchId AndAlso m.EmploymentId = settlement.EmploymentId
                                                   Order By m.ModelSortId,
                                                            m.ModelName
                                                   Select m

                ' Each matching result, ordered by ModelSortId and then ModelName, becomes one
                ' row: year, month, employee id, wage type key, value, factor in the Stundensatz
                ' column, and a fixed currency.
                linesWageTypes.Append(AppendField(Year))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.Append(AppendField(Month))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.Append(AppendField(GetEmployeeId(settlement)))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.Append(AppendField(modelResult.ModelWageTypeKey))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.Append(AppendField(CDbl(modelResult.Value)))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                linesWageTypes.Append(AppendField(CDbl(modelResult.Factor)))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' The currency is the last column and gets no trailing delimiter, which matches
                ' the header row.
                linesWageTypes.Append(AppendField("Euro"))
                linesWageTypes.AppendLine()

            Next

            Return True
        End Function

        ''' <summary>
        ''' CInt on the external id throws if it cannot be converted; without external ids the
        ''' internal EmployeeId is returned.
        ''' </summary>
        Private Function GetEmployeeId(data As Settlement) As Integer
            If UseExternalEmployeeIds Then
                Return CInt(data.EmployeeExternalId)
            End If
            Return data.EmployeeId
        End Function

#End Region

    End Class

End Namespace
