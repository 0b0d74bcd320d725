' Builds the Sage payroll export as two semicolon-separated text files. The constructor fixes the
' format conventions. Export then walks every settlement, appending absence lines and wage type
' lines to two StringBuilders, and saves both files only after the loop. Both file names share a
' prefix made from client number, year and month. Absence days are first merged into runs of
' consecutive days of the same export type, and each run becomes one line. Wage types get one line
' per matching model result. A failure for any employee stops the export with that employee's name
' in the message, so that call saves neither file.
Imports System.Text
Imports System.Linq

Namespace Settlements
    Public Class ExportParameterSage
        Inherits ExportParameter
        Implements IExportParameterCommands

        Public Sub New()
            ' Delimiters are set up before the format flags. A False result turns into a
            ' construction failure.
            If Not DefineDelimiters() Then
                Throw New Exception("Error defining delimiters.")
            End If

            ExportFormat = ExportFormatEnum.Sage
            CostCenterIdSupported = True
            CostUnitIdSupported = True

            ' The output code page follows Encoding.Default, not a fixed encoding.
            DataFileEncoding = Encoding.Default
        End Sub

        ''' <summary>
        ''' Each allowed-delimiter list holds exactly one entry, and that entry is also the selected
        ''' delimiter, so this format offers no alternatives. OtherFieldDelimiter repeats the
        ''' semicolon as a char.
        ''' </summary>
        Public Function DefineDelimiters() As Boolean Implements IExportParameterCommands.DefineDelimiters
            FieldDelimiters = New List(Of DelimiterEnum)
            FieldDelimiters.AddRange({DelimiterEnum.Semicolon})
            FieldDelimiter = DelimiterEnum.Semicolon
            OtherFieldDelimiter = ";"c

            RecordDelimiters = New List(Of DelimiterEnum)
            RecordDelimiters.AddRange({DelimiterEnum.EnterReturn})
            RecordDelimiter = DelimiterEnum.EnterReturn

            TextDelimiters = New List(Of DelimiterEnum)
            TextDelimiters.AddRange({DelimiterEnum.DoubleQuote})
            TextDelimiter = DelimiterEnum.DoubleQuote

            CommentsAllowed = False
            ' Comments are disabled, and the comment character is whatever GetChar returns for
            ' None.
            CommentChar = GetChar(DelimiterEnum.None)

            ' Numbers use a comma as the decimal separator and dates use a dot between parts. The
            ' three date formats cover full dates, month/year values and year-only values.
            DecimalPointDelimiter = ","c
            DatePartDelimiter = "."c

            RemoveApostrophe = True

            FullDateFormat = DateFormatEnum.FormatDDMMYYYY
            MonthYearFormat = DateFormatEnum.Format01MMYYYY
            YearFormat = DateFormatEnum.Format0101YYYY

            Return True
        End Function

        Public Function CreateFileName() As String Implements IExportParameterCommands.CreateFileName
            ' Year is zero-padded to four digits and Month to two, so month 3 becomes "03". The
            ' base name has no extension; the two data file names below add suffix and ".txt".
            Return String.Format("Sage_{0}_{1:0000}_{2:00}", ClientNumber, Year, Month)
        End Function

        Private Function CreateWageTypesFileName() As String
            Return String.Format("{0}_Lohndaten.txt", CreateFileName())
        End Function

        Private Function CreateAbsencesFileName() As String
            Return String.Format("{0}_Fehlzeiten.txt", CreateFileName())
        End Function

        ''' <summary>
        ''' Nothing is written here. Returning True only lets Export pass its definition-file step.
        ''' </summary>
        Public Function CreateDefinitionFile() As Boolean Implements IExportParameterCommands.CreateDefinitionFile
            Try
                Return True
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Like the definition file, no header is produced. The True result keeps Export going.
        ''' </summary>
        Public Function CreateHeader() As Boolean Implements IExportParameterCommands.CreateHeader
            Try
                Return True
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Export(ByVal settlements As IEnumerable(Of Settlement), ByVal modelResults As IEnumerable(Of ModelResult), ByVal exportOptions As Dictionary(Of Guid, ModelExportOptions)) As Boolean Implements IExportParameterCommands.Export
            ' The folder is created before full paths are built for both data files.
            CreateOutputFolder()

            Dim dataFileNameFullAbsences As String = GetFullFileName(CreateAbsencesFileName())
            Dim dataFileNameFullWageTypes As String = GetFullFileName(CreateWageTypesFileName())

            If Not CreateDefinitionFile() Then
                Throw New Exception("Definition file could not be created.")
            End If
            If Not CreateHeader() Then
                Throw New Exception("Header could not be created.")
            End If

            ' Both builders collect lines for all employees. Nothing reaches disk until every
            ' settlement has succeeded.
            Dim linesAbsences As New StringBuilder
            Dim linesWageTypes As New StringBuilder

            For Each settlement In settlements
                ' The check sits inside the loop. With no settlements, ClientNumber is never
                ' validated and both files are saved empty.
                If Not IsNumeric(ClientNumber) Then
                    Throw New InvalidCastException("Die Mandatennummer muss bei Sage-Exporten numerisch sein!")
                End If

                ' A False result is thrown inside the Try, so it is caught and wrapped again. The
                ' caller sees an outer exception naming the employee, with the original error as
                ' its inner exception.
                Try
                    If Not ExportAbsences(settlement, modelResults, linesAbsences) Then
                        Throw New Exception(String.Format("Error while exporting absence data {0} {1}", settlement.EmployeeFirstName, settlement.EmployeeLastName))
                    End If
                Catch ex As Exception
                    Throw New Exception(String.Format("Error while exporting absence data {0} {1}", settlement.EmployeeFirstName, settlement.EmployeeLastName), ex)
                End Try

                Try
                    If Not ExportWageTypes(settlement, modelResults, linesWageTypes) Then
                        Throw New Exception(String.Format("Error while exporting wage type data {0} {1}", settlement.EmployeeFirstName, settlement.EmployeeLastName))
                    End If
                Catch ex As Exception
                    Throw New Exception(String.Format("Error while exporting wage type data {0} {1}", settlement.EmployeeFirstName, settlement.EmployeeLastName), ex)
                End Try

            Next

            ' Absences are saved first, then wage types, with the same encoding.
            Save(dataFileNameFullAbsences, linesAbsences, DataFileEncoding)
            Save(dataFileNameFullWageTypes, linesWageTypes, DataFileEncoding)
            Return True
        End Function

        Private Function ExportAbsences(settlement As Settlement,
                                        modelResults As IEnumerable(Of ModelResult),
                                        linesAbsences As StringBuilder) As Boolean


            ' Only model results with the settlement's batch and employment ids contribute lines.
            For Each modelResult In modelResults.Where(Function(m) m.BatchId = settlement.BatchId AndAlso
                                                                   m.EmploymentId = settlement.EmploymentId)

                ' Absences count only if they have a non-blank export name, a non-zero value and
                ' an export id. Sorting by export id, then day, places each type's days next to
                ' each other in date order, which the grouping loop relies on.
                Dim absences As List(Of AbsenceResult) = modelResult.UsedAbsences.Where(Function(a) Not String.IsNullOrWhiteSpace(a.AbsenceTypeExportName) AndAlso a.Value <> 0 AndAlso a.AbsenceTypeExportId.HasValue).OrderBy(Function(a) a.AbsenceTypeExportId.Value).ThenBy(Function(a) a.AbsenceDay).Select(Function(a) a).ToList()
                Dim groupedAbsences As New List(Of List(Of AbsenceResult))
                Dim currentPeriod As New List(Of AbsenceResult)
                Dim currentAbsence As AbsenceResult
                Dim previousAbsence As AbsenceResult
                ' A new period starts when the export id changes or the day is not exactly one
                ' after the previous one. For example, type 5 on days 3, 4 and 6 gives the periods
                ' [3,4] and [6]. A repeated day of the same type also opens a new period.
                While absences.Count > 0
                    currentAbsence = absences.First
                    previousAbsence = currentPeriod.LastOrDefault
                    If previousAbsence IsNot Nothing AndAlso (previousAbsence.AbsenceTypeExportId.Value <> currentAbsence.AbsenceTypeExportId.Value OrElse previousAbsence.AbsenceDay.AddDays(1) <> currentAbsence.AbsenceDay) Then
                        groupedAbsences.Add(currentPeriod)
                        currentPeriod = New List(Of AbsenceResult)
                    End If
                    currentPeriod.Add(currentAbsence)
                    absences.RemoveAt(0)
                End While
                ' This adds the last open period. If there are no absences, currentPeriod stays empty and
                ' no line is written.
                If currentPeriod.Count > 0 Then groupedAbsences.Add(currentPeriod)

                ' Each period becomes one line, with its first and last day as the from and until
                ' fields.
                For Each absences_ In groupedAbsences

                    Dim firstAbsence As AbsenceResult = absences_.First
                    Dim lastAbsence As AbsenceResult = absences_.Last

                    ' Key_1
                    linesAbsences.Append(AppendField(CInt(ClientNumber)))
                    ' CInt relies on the IsNumeric check in Export. A numeric string with decimals
                    ' is rounded by CInt rather than rejected.
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' Key_2 (Month)
                    linesAbsences.Append(AppendField(Month))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' Key_3 (Year)
                    linesAbsences.Append(AppendField(Year))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' Key_4 (EmployeeId, PersonalId)
                    linesAbsences.Append(AppendField(GetEmployeeId(settlement)))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' Key_5 (AbsenceId)
                    linesAbsences.Append(AppendField(firstAbsence.AbsenceTypeExportId.Value))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' Key_6 (AbsenceFrom)
                    linesAbsences.Append(AppendField(firstAbsence.AbsenceDay))
                    ' Empty fields still get their delimiter, so every later column keeps its
                    ' fixed position.
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' Key_7
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' Key_8 (AbsenceUntil)
                    linesAbsences.Append(AppendField(lastAbsence.AbsenceDay))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' Key_9 ("N")
                    linesAbsences.Append(AppendField("N"))
                    linesAbsences.Append(GetChar(FieldDelimiter))
                    ' The second delimiter leaves one empty field before the two duration fields.
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    'Key_12 (AbsenceDuration+, Fehlzeitendauer bei Absenz)
                    If firstAbsence.Value <> 0 Then
                        Dim duration = firstAbsence.Value.ToString("0.00")
                        If Not duration.EndsWith("50") AndAlso Not duration.EndsWith("00") Then
                            Throw New Exception(String.Format("Fehlzeiten ({0:0.00}) dürfen nur ganze oder halbe Tage sein.", firstAbsence.Value))
                        End If
                        linesAbsences.Append(AppendField(Convert.ToDouble(firstAbsence.Value)))
                    End If
                    linesAbsences.Append(GetChar(FieldDelimiter))
                    ' For a one-day period, first and last are the same entry, so the same
                    ' duration is written in both fields.
                    If lastAbsence.Value <> 0 Then
                        Dim duration = lastAbsence.Value.ToString("0.00")
                        If Not duration.EndsWith("50") AndAlso Not duration.EndsWith("00") Then
                            Throw New Exception(String.Format("Fehlzeiten ({0:0.00}) dürfen nur ganze oder halbe Tage sein.", lastAbsence.Value))
                        End If
                        linesAbsences.Append(AppendField(Convert.ToDouble(lastAbsence.Value)))
                    End If
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' The record ends with AppendLine, not with the RecordDelimiter setting.
                    linesAbsences.AppendLine()

                Next

            Next

            Return True
        End Function

        Private Function ExportWageTypes(settlement As Settlement,
                                         modelResults As IEnumerable(Of ModelResult),
                                         linesWageTypes As StringBuilder) As Boolean

            ' Lines follow ModelSortId, then ModelName. Each matching model result gives exactly
            ' one line, and Select is an identity projection.
            Dim modelListOrdered = modelResults.Where(Function(m) m.BatchId = settlement.BatchId AndAlso
                                                                  m.EmploymentId = settlement.EmploymentId) _
                                               .OrderBy(Function(m) m.ModelSortId) _
                                               .ThenBy(Function(m) m.ModelName) _
                                               .Select(Function(m) m)

            ' This repeats Export's numeric check before any wage type line is appended.
            If Not IsNumeric(ClientNumber) Then
                Throw New InvalidCastException("Die Mandatennummer muss bei Sage-Exporten numerisch sein!")
            End If

            For Each model In modelListOrdered

                ' Key_1
                linesWageTypes.Append(AppendField(CInt(ClientNumber)))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Key_2 (Month)
                linesWageTypes.Append(AppendField(Month))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Key_3 (Year)
                linesWageTypes.Append(AppendField(Year))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Key_4 (EmployeeId, PersonalId)
                linesWageTypes.Append(AppendField(GetEmployeeId(settlement)))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Key_5 (WageTypeId)
                linesWageTypes.Append(AppendField(model.ModelWageTypeKey))
                ' The wage type key goes out as stored, and the next field is left empty.
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Key_6
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Key_7 (CostcenterId)
                If UseCostCenterId = ExportParameter.UseEnum.SupportedUse Then
                    linesWageTypes.Append(AppendField(model.CostcenterId))
                End If
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Key_8 (CostUnitId)
                If UseCostUnitId = ExportParameter.UseEnum.SupportedUse Then
                    linesWageTypes.Append(AppendField(model.CostUnitId))
                End If
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Key_9
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Key_10 (Factor)
                linesWageTypes.Append(AppendField(CDbl(model.Factor)))
                ' Factor and amount are both converted to Double before formatting.
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Key_11 (Amount)
                linesWageTypes.Append(AppendField(Convert.ToDouble(model.Value)))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                'Key_12
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Key_13
                linesWageTypes.Append(AppendField(model.ModelWageTypeName))
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Kostenstellenbezeichnung (Position: 19)
                linesWageTypes.Append(GetChar(FieldDelimiter))

                ' Each model result ends in one record, including the trailing empty field.
                linesWageTypes.AppendLine()

            Next

            Return True
        End Function

        ''' <summary>
        ''' With external ids enabled, a value CInt cannot convert throws, and Export wraps that
        ''' error with the employee's name.
        ''' </summary>
        Private Function GetEmployeeId(data As Settlement) As Integer
            If UseExternalEmployeeIds Then
                Return CInt(data.EmployeeExternalId)
            Else
                Return data.EmployeeId
            End If
        End Function

    End Class

End Namespace
