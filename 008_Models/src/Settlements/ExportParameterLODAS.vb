' Builds a LODAS import file for one client and payroll month. The constructor fixes delimiters,
' Windows-1252 encoding and date formats. CreateHeader starts a fresh buffer with three parts: an
' [Allgemein] settings block, a [Satzbeschreibung] block declaring record layouts 1 and 2, and the
' [Bewegungsdaten] marker. Export then appends data rows for every settlement into that same
' buffer and saves it once under CreateFileName. For each settlement, absence-day rows of layout 2
' are written before its wage type rows of layout 1, and both helpers append to the shared private
' buffer, so CreateHeader must run before either of them.
Imports System.Text

Namespace Settlements

    Public Class ExportParameterLODAS
        Inherits ExportParameter
        Implements IExportParameterCommands
        '
        ' Die Daten/Erklärungen beziehen sich auf K:\Doc-HR\Lodas\LODAS_Schnittstelle_Exportdatei.pdf
        '
        Sub New()
            ' Delimiters and date formats are set before anything else, and construction throws if
            ' DefineDelimiters reports False.
            If Not DefineDelimiters() Then Throw New Exception("Error defining delimiters.")

            ' Both the data file and the configuration file are written with the Windows-1252 code
            ' page.
            DataFileEncodingWebName = "Windows-1252"
            ConfigurationFileEncodingWebName = "Windows-1252"

            ExportFormat = ExportFormatEnum.LODAS

            ' The supported flags are cleared here, but both record layouts still carry
            ' kostenstelle and kostentraeger columns, which are filled from each model result.
            CostCenterIdSupported = False
            CostUnitIdSupported = False

        End Sub

        ''' <summary>
        ''' Output buffer shared by CreateHeader, which replaces it, and the export helpers, which
        ''' append to it; it is Nothing until CreateHeader has run.
        ''' </summary>
        Private _lines As Text.StringBuilder

#Region "Delimiters"

        ''' <summary>
        ''' Returns True once all delimiter, comment, decimal and date settings are assigned; the
        ''' first entry of each list becomes the active choice.
        ''' </summary>
        Function DefineDelimiters() As Boolean Implements IExportParameterCommands.DefineDelimiters

            FieldDelimiters = New List(Of DelimiterEnum) From {
                DelimiterEnum.Semicolon, DelimiterEnum.Star, DelimiterEnum.Pipe, DelimiterEnum.Backslash, DelimiterEnum.Tilde, DelimiterEnum.Dollar, DelimiterEnum.Paragraph
            }
            ' Semicolon is the first entry and therefore the default field delimiter; CreateHeader
            ' writes a Feldtrennzeichen line only when a different one is chosen.
            FieldDelimiter = FieldDelimiters.First
            OtherFieldDelimiter = GetChar(FieldDelimiters.First)

            ' CrLf mit festem Zeichen
            RecordDelimiters = New List(Of DelimiterEnum) From {DelimiterEnum.EnterReturn}
            RecordDelimiter = RecordDelimiters.First

            ' Zeichen um Text
            TextDelimiters = New List(Of DelimiterEnum) From {
                DelimiterEnum.DoubleQuote, DelimiterEnum.Quote
            }
            TextDelimiter = TextDelimiters.First

            CommentsAllowed = False
            ' The star is kept as comment character even though comments are disabled;
            ' CreateHeader compares against the same star and then omits the Kommentarkennzeichen
            ' line.
            CommentChar = GetChar(DelimiterEnum.Star)

            ' A comma decimal separator equals the value CreateHeader treats as default, so no
            ' Zahlenkomma line is written unless this setting is changed.
            DecimalPointDelimiter = GetChar(DelimiterEnum.Comma)
            DatePartDelimiter = GetChar(DelimiterEnum.Dot)
            RemoveApostrophe = True

            FullDateFormat = DateFormatEnum.FormatDDMMYYYY
            ' Month-year values are written with day 01, which is why the export helpers pass the
            ' first day of the export month.
            MonthYearFormat = DateFormatEnum.Format01MMYYYY
            YearFormat = DateFormatEnum.Format0101YYYY

            Return True
        End Function

#End Region

#Region "File"

        Function CreateFileName() As String Implements IExportParameterCommands.CreateFileName
            ' ClientNumber is inserted unpadded, Year is padded to four digits and Month to two,
            ' so Month 3 appears as 03 before the .txt extension.
            Return String.Format("LODAS_{0}_{1:0000}_{2:00}.txt", ClientNumber, Year, Month)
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

                ' A new buffer is created on every call, so calling CreateHeader again discards
                ' everything appended before.
                _lines = New Text.StringBuilder

                _lines.AppendLine("[Allgemein]")
                _lines.AppendLine()

                _lines.AppendLine("Ziel=LODAS")
                _lines.AppendLine(String.Format("BeraterNr={0}", TaxConsultantNumber))
                _lines.AppendLine(String.Format("MandantenNr={0}", ClientNumber))
                ' Settings equal to the defaults assumed here (semicolon, double quote, comma,
                ' star) are left out; only deviations produce a line.
                If FieldDelimiter <> DelimiterEnum.Semicolon Then _lines.AppendLine(String.Format("Feldtrennzeichen={0}", GetChar(FieldDelimiter)))
                If TextDelimiter <> DelimiterEnum.DoubleQuote Then _lines.AppendLine(String.Format("Stringbegrenzer={0}", GetChar(TextDelimiter)))
                _lines.AppendLine(String.Format("Datumsformat={0}", AppendField(DateFormatEnum.FormatDDMMYYYY)))
                If DecimalPointDelimiter <> ","c Then _lines.AppendLine(String.Format("Zahlenkomma={0}", DecimalPointDelimiter))
                If CommentChar <> "*"c Then _lines.AppendLine(String.Format("Kommentarkennzeichen={0}", CommentChar))
                ' Written with an empty value.
                _lines.AppendLine("StammdatenGueltigAb=")
                ' Emitted only when external ids are in use, so the value written is then always
                ' Ja.
                If UseExternalEmployeeIds Then _lines.AppendLine(String.Format("BetrieblichePNrVerwenden={0}", If(UseExternalEmployeeIds, "Ja", "Nein")))
                _lines.AppendLine()

                ' The first AppendLine ends the section name line and the second adds the blank
                ' line after it.
                _lines.Append("[Satzbeschreibung]")
                _lines.AppendLine()
                _lines.AppendLine()

                '-----------------------------------------------------------
                _lines.Append("1;u_lod_bwd_buchung_standard;")
                ' Layout 1 lists the columns in the order WriteRecordDescriptionDefault writes
                ' them: period, code, value, cost center, cost unit, wage type and employee
                ' number.
                _lines.Append("abrechnung_zeitraum#bwd;")
                _lines.Append("bs_nr#bwd;")
                _lines.Append("bs_wert_butab#bwd;")
                _lines.Append("kostenstelle#bwd;")
                _lines.Append("kostentraeger#bwd;")
                _lines.Append("la_eigene#bwd;")
                ' Both layouts switch to pnr_betriebliche when external ids are used.
                _lines.Append(String.Format("{0}", If(UseExternalEmployeeIds, "pnr_betriebliche#psd;", "pnr#bwd;")))
                _lines.AppendLine()
                _lines.AppendLine()

                '-----------------------------------------------------------
                _lines.Append("2;u_lod_bwd_buchung_kalendarium;")
                ' Layout 2 matches ExportAbsences field by field: period, absence type export
                ' name, code, day of month, calendar week, weekday, cost center, cost unit, wage
                ' type, employee number and the per-day value.
                _lines.Append("abrechnung_zeitraum#bwd;")
                _lines.Append("as_kal#bwd;")
                _lines.Append("bs_nr#bwd;")
                _lines.Append("kalendertag#bwd;")
                _lines.Append("kalenderwoche#bwd;")
                _lines.Append("wochentag#kal;")
                _lines.Append("kostenstelle#bwd;")
                _lines.Append("kostentraeger#bwd;")
                _lines.Append("la_eigene#bwd;")
                _lines.Append(String.Format("{0}", If(UseExternalEmployeeIds, "pnr_betriebliche#psd;", "pnr#bwd;")))
                _lines.Append("stunden_pro_tag#bwd;")
                _lines.AppendLine()

                _lines.AppendLine()
                ' Data rows appended by Export follow directly after this section marker.
                _lines.AppendLine("[Bewegungsdaten]")
                _lines.AppendLine()

                Return True

            Catch ex As Exception
                Throw ex
            End Try
        End Function

#End Region

#Region "Export"

        Function Export(settlements As IEnumerable(Of Settlement), modelResults As IEnumerable(Of ModelResult), exportOptions As Dictionary(Of Guid, ModelExportOptions)) As Boolean Implements IExportParameterCommands.Export

            ' The order is folder, file name, definition file, header, per-settlement rows, and a
            ' single Save at the end, so nothing is saved if any settlement fails.
            CreateOutputFolder()

            Dim fileName As String = GetFullFileName(CreateFileName())
            If Not CreateDefinitionFile() Then Throw New Exception("Definition file could Not be created.")
            If Not CreateHeader() Then Throw New Exception("Header could Not be created.")

            For Each settlement In settlements

                Try

                    ' A False result or an exception from the helper both surface as an exception
                    ' naming the employee, with the original kept as inner exception.
                    If Not ExportAbsences(settlement, modelResults, _lines) Then Throw New Exception(String.Format("Error While exporting absence data {0} {1}", settlement.EmployeeFirstName, settlement.EmployeeLastName))

                Catch ex As Exception
                    Throw New Exception(String.Format("Error While exporting absence data {0} {1}", settlement.EmployeeFirstName, settlement.EmployeeLastName), ex)
                End Try

                Try

                    If Not ExportWageTypes(settlement, modelResults, _lines) Then Throw New Exception(String.Format("Error While exporting wage type data {0} {1}", settlement.EmployeeFirstName, settlement.EmployeeLastName))

                Catch ex As Exception
                    Throw New Exception(String.Format("Error While exporting wage type data {0} {1}", settlement.EmployeeFirstName, settlement.EmployeeLastName), ex)
                End Try

            Next

            ' The whole buffer, header included, is saved in one write with the data file
            ' encoding.
            Save(fileName, _lines, DataFileEncoding)

            Return True

        End Function


        Private Function ExportAbsences(settlement As Settlement, modelResults As IEnumerable(Of ModelResult), linesAbsences As Text.StringBuilder) As Boolean

            ' Calendar week and weekday name come from the application culture, so the same day
            ' can yield a different week number or day name under another culture.
            Dim calendar As Globalization.Calendar = My.Application.Culture.Calendar
            Dim dateTimeFormat As Globalization.DateTimeFormatInfo = My.Application.Culture.DateTimeFormat

            For Each modelResult As ModelResult In modelResults
                ' Only results of the settlement's batch and employment are used; unlike
                ' ExportWageTypes, no sorting is applied here.
                If modelResult.BatchId <> settlement.BatchId OrElse modelResult.EmploymentId <> settlement.EmploymentId Then Continue For

                For Each absence As AbsenceResult In modelResult.UsedAbsences

                    ' Absences without an export name produce no row.
                    If String.IsNullOrWhiteSpace(absence.AbsenceTypeExportName) Then Continue For

                    ' Record type 2 selects the u_lod_bwd_buchung_kalendarium layout declared in
                    ' the header.
                    linesAbsences.Append(AppendField(2))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    linesAbsences.Append(AppendField(New Date(Year, Month, 1), MonthYearFormat))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    linesAbsences.Append(AppendField(absence.AbsenceTypeExportName))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' The code pair depends on whether the value is in hours. For example, an
                    ' Urlaub absence from a Zeiten model gets 73, otherwise 79, and
                    ' unbezahlterUrlaub gets 71 or 77. Any absence type not listed throws and
                    ' aborts the whole export.
                    Dim exportValueIsHours As Boolean = absence.ModelValueType = HumanResourcesEnums.AbrechnungsmodellWerteTypen.Zeiten
                    Dim absenceCode As Integer
                    Select Case absence.AbsenceTypeType
                        Case HumanResourcesEnums.FehlgrundTyp.ArbeitsunfAenderung : absenceCode = If(exportValueIsHours, 73, 79)
                        Case HumanResourcesEnums.FehlgrundTyp.Anwesenheit : absenceCode = If(exportValueIsHours, 73, 79)
                        Case HumanResourcesEnums.FehlgrundTyp.Arbeitslosigkeit : absenceCode = If(exportValueIsHours, 72, 78)
                        Case HumanResourcesEnums.FehlgrundTyp.Urlaub : absenceCode = If(exportValueIsHours, 73, 79)
                        Case HumanResourcesEnums.FehlgrundTyp.Arztbesuch : absenceCode = If(exportValueIsHours, 73, 79)
                        Case HumanResourcesEnums.FehlgrundTyp.unbezahlterUrlaub : absenceCode = If(exportValueIsHours, 71, 77)
                        Case Else : Throw New ArgumentOutOfRangeException(String.Format("Unbekannter Wert {0} in {1}.{2}", absence.AbsenceTypeType, NameOf(absence), NameOf(absence.AbsenceTypeType)))
                    End Select
                    linesAbsences.Append(AppendField(absenceCode))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' The day of month is padded to two digits, so the 5th becomes 05.
                    linesAbsences.Append(absence.AbsenceDay.Day.ToString("00"))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    linesAbsences.Append(AppendField(calendar.GetWeekOfYear(absence.AbsenceDay, dateTimeFormat.CalendarWeekRule, dateTimeFormat.FirstDayOfWeek)))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    linesAbsences.Append(dateTimeFormat.GetShortestDayName(absence.AbsenceDay.DayOfWeek))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    linesAbsences.Append(AppendField(modelResult.CostcenterId))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' A non-numeric cost unit id is written as an empty field instead of being
                    ' converted.
                    linesAbsences.Append(If(IsNumeric(modelResult.CostUnitId), AppendField(CInt(modelResult.CostUnitId)), String.Empty))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    linesAbsences.Append(AppendField(modelResult.ModelWageTypeKey))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    linesAbsences.Append(AppendField(GetEmployeeId(settlement)))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    ' The absence value fills the last column; like every other field it is
                    ' followed by a delimiter before the line break.
                    linesAbsences.Append(AppendField(CDbl(absence.Value)))
                    linesAbsences.Append(GetChar(FieldDelimiter))

                    linesAbsences.AppendLine()
                Next

            Next

            Return True

        End Function

        Private Function ExportWageTypes(settlement As Settlement, modelResults As IEnumerable(Of ModelResult), linesWageTypes As Text.StringBuilder) As Boolean

            ' The settlement's results are written ordered by ModelSortId and then ModelName.
            For Each modelResult As ModelResult In From m As ModelResult In modelResults
                                                   Where m.BatchId = settlement.BatchId AndAlso m.EmploymentId = settlement.EmploymentId
                                                   Order By m.ModelSortId,
                                                            m.ModelName
                                                   Select m

                ' All listed summary types use the same record writer; an unlisted type throws and
                ' stops the export.
                Select Case modelResult.ModelSummaryType

                    Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Zeiten
                        WriteRecordDescriptionDefault(settlement, linesWageTypes, modelResult)

                    Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Ueberstunden
                        WriteRecordDescriptionDefault(settlement, linesWageTypes, modelResult)

                    Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.UnbezahlterUrlaub
                        WriteRecordDescriptionDefault(settlement, linesWageTypes, modelResult)

                    Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Urlaub
                        WriteRecordDescriptionDefault(settlement, linesWageTypes, modelResult)

                    Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Geld
                        WriteRecordDescriptionDefault(settlement, linesWageTypes, modelResult)

                    Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Stunden
                        WriteRecordDescriptionDefault(settlement, linesWageTypes, modelResult)

                    Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Tage
                        WriteRecordDescriptionDefault(settlement, linesWageTypes, modelResult)

                    Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Maandau
                        WriteRecordDescriptionDefault(settlement, linesWageTypes, modelResult)

                    Case Else
                        Throw New ArgumentOutOfRangeException(String.Format("Unbekannter Wert {0} in {1}.{2}", modelResult.ModelSummaryType, NameOf(modelResult), NameOf(modelResult.ModelSummaryType)))

                End Select

            Next

            Return True
        End Function


        ''' <summary>
        ''' Writes one layout 1 row whose columns follow the [Satzbeschreibung] entry for record 1.
        ''' </summary>
        Private Sub WriteRecordDescriptionDefault(settlement As Settlement, linesWageTypes As StringBuilder, modelResult As ModelResult)

            linesWageTypes.Append(AppendField(1))
            linesWageTypes.Append(GetChar(FieldDelimiter))

            linesWageTypes.Append(AppendField(New Date(Year, Month, 1), MonthYearFormat))
            linesWageTypes.Append(GetChar(FieldDelimiter))

            ' Only Ueberstunden, UnbezahlterUrlaub and Stunden carry a code. After two-digit
            ' padding they read 11, 02 and 01; all other listed types leave the field empty.
            Dim absenceCode As Integer?
            Select Case modelResult.ModelSummaryType
                Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Zeiten : absenceCode = Nothing
                Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Ueberstunden : absenceCode = 11
                Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.UnbezahlterUrlaub : absenceCode = 2
                Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Urlaub : absenceCode = Nothing
                Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Geld : absenceCode = Nothing
                Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Stunden : absenceCode = 1
                Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Tage : absenceCode = Nothing
                Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Maandau : absenceCode = Nothing
                Case Else : Throw New ArgumentOutOfRangeException(String.Format("Unbekannter Wert {0} in {1}.{2}", modelResult.ModelSummaryType, NameOf(modelResult), NameOf(modelResult.ModelSummaryType)))
            End Select

            linesWageTypes.Append(If(absenceCode.HasValue, absenceCode.Value.ToString("00"), String.Empty))
            linesWageTypes.Append(GetChar(FieldDelimiter))

            linesWageTypes.Append(AppendField(CDbl(modelResult.Value)))
            linesWageTypes.Append(GetChar(FieldDelimiter))

            linesWageTypes.Append(AppendField(modelResult.CostcenterId))
            linesWageTypes.Append(GetChar(FieldDelimiter))

            ' Unlike the absence rows, the cost unit id is passed on without a numeric check.
            linesWageTypes.Append(AppendField(modelResult.CostUnitId))
            linesWageTypes.Append(GetChar(FieldDelimiter))

            linesWageTypes.Append(AppendField(modelResult.ModelWageTypeKey))
            linesWageTypes.Append(GetChar(FieldDelimiter))

            linesWageTypes.Append(AppendField(GetEmployeeId(settlement)))
            linesWageTypes.Append(GetChar(FieldDelimiter))

            linesWageTypes.AppendLine()
        End Sub

        ''' <summary>
        ''' With external ids enabled, the external id is converted with CInt, which throws if it
        ''' cannot be converted to an integer; otherwise the internal EmployeeId is returned.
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
