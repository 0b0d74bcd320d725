' Writes settlement results as a delimited text data file, plus a companion .ini definition file
' that a payroll program's import reads. The public Export first fixes the column list from the
' cost-center and cost-unit switches. It then writes the definition file, starts the shared buffer
' with a header line, and for each settlement appends absence rows followed by wage-type rows.
' Finally it trims trailing record delimiters and saves the buffer. All rows are built in the
' instance StringBuilder _lines, and the definition file and the row writers read the same _fields
' list, so the field count declared in the .ini matches the columns written. The nested AbsenceKey
' class holds the fixed catalogue of absence keys used to validate and classify absence rows.
Imports System.Text
Imports Models.Settlements
Imports System.IO
Imports HumanResourcesEnums
Imports HumanResourcesEnums.Settlements

Namespace Settlements
''' <summary>
''' Exports settlements data into a text file. The text file can be imported into the Lohn und Gehalt software of the brain-force company.
''' </summary>
''' <remarks>
''' This export format does not support to export any PostProcesses or CustomPostprocess codes. This is because normal postprocesses do not make sense
''' and do not fit to the <see cref="ModelResult.ModelWageTypeKey"/> field. They only fit to the PostProcess codes. But since PostProcess codes are not available
''' for customers who use customer defined wage types and formulas. In order not to disadvantage these customers we have decided not to export postprocesss codes.
''' </remarks>
Public Class ExportParameterLohnUndGehalt
    Inherits ExportParameter
    Implements IExportParameterCommands

#Region "Enums"
    ''' <summary>
    ''' Possible legal reasons for interruption
    ''' </summary>
    Enum MatterOfInterruption
        ''' <summary>
        ''' No is the first member and so has the value 0, which is also what an AbsenceKey gets
        ''' when Interruption is not set in its initializer.
        ''' </summary>
        No
        Yes
        YesUnpaidLeave
        YesIndustrialDispute
        YesOneMonthPeriod
        YesThreeMonthPeriod
        YesAfterFlexTimeWageRecordWithdrawal
        YesImmidiateSuspension
    End Enum

    ''' <summary>
    ''' Possible salary cut modes
    ''' </summary>
    Enum SalaryCutMode
        ''' <summary>
        ''' No is 0 and is the default for an AbsenceKey whose SalaryCut is not set; Days and Hours
        ''' tell whether the cut is counted in days or in hours.
        ''' </summary>
        No
        Days
        Hours
    End Enum

    ''' <summary>
    ''' Possible unpaid absence modes
    ''' </summary>
    Enum UnpaidAbsenceMode
        ''' <summary>
        ''' No is 0 and is the default; Excused and Unexcused separate unpaid absences by whether
        ''' they are excused.
        ''' </summary>
        No
        Excused
        Unexcused
    End Enum
#End Region

#Region "Class AbsenceKey"
    ''' <summary>
    ''' Available Absence Keys for LoGe
    ''' </summary>
    Public Class AbsenceKey
        ''' <summary>
        ''' Numeric Key
        ''' </summary>
        Public Property Key As String

        ''' <summary>
        ''' Displayable Name
        ''' </summary>
        Public Property Title As String

        ''' <summary>
        ''' Setllement salary cut mode for the AK
        ''' </summary>
        Public Property SalaryCut As SalaryCutMode

        ''' <summary>
        ''' Right to continued pay
        ''' </summary>
        Public Property RightToContinuedPay As Boolean

        ''' <summary>
        ''' Anwesenheitsstunde
        ''' </summary>
        Public Property AnwStd As Boolean

        ''' <summary>
        ''' Matter of interruption
        ''' </summary>
        Public Property Interruption As MatterOfInterruption

        ''' <summary>
        ''' Unpaid absence
        ''' </summary>
        Public Property UnpaidAbsence As UnpaidAbsenceMode

        ''' <summary>
        ''' Get a list of valid absences with the matching parameter
        ''' </summary>
        ''' <remarks>
        ''' because we are not allowed to change the default-constructor.
        ''' we are forced to do this ugly, therefore we have at least a list of all valid 
        ''' absences in this release.
        ''' </remarks>
        Public Shared ReadOnly Property ValidAbsences As List(Of AbsenceKey)
            Get
                ' Builds a fresh list from the array literal on every read, so each call to
                ' GetValidAbsence or IsValidAbsence rebuilds the whole catalogue. Callers can
                ' change the returned list without affecting later reads. Keys are unique in the
                ' literal, so a lookup by key finds at most one entry.
                Return {
                    New AbsenceKey() With {.Key = "1", .Title = "Zeitlohn", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = True, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "2", .Title = "Zeitlohn 2", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = True, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "3", .Title = "Zeitlohn 3", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = True, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "4", .Title = "Zeitlohn 4", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = True, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "5", .Title = "Zeitlohn 5", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = True, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "AA", .Title = "Arbeitszeitkonto Aufbau", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "AE", .Title = "Arbeitszeitkonto Entnahme", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "AF", .Title = "Arbeitsfrei ohne Lohnanspruch", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesUnpaidLeave, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "AM", .Title = "Ausbildung zum Meister", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "AS", .Title = "Aussperrung", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesIndustrialDispute, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "BR", .Title = "Betriebsratstätigkeit", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = True, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "EK", .Title = "Krank bei Eintritt ohne Lohnfortzahlung", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "EO", .Title = "Entgeltfortzahlung wegen Organ-/Gewebespende", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "ER", .Title = "Einstellung Krankengeld wegen voller Erwerbsminderungsrente", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesOneMonthPeriod, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "ES", .Title = "Entgelt in Höhe Kug (SV durch AN und AG)", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "EÜ", .Title = "Eignungsübung", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "EZ", .Title = "Elternzeit", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "F", .Title = "Feiertag", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "FE", .Title = "Fehlt entschuldigt (bezahlt)", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "FK", .Title = "Feiertag im Kug-Zeitraum (SV durch AG)", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "FN", .Title = "Fehlstunden unbez./unentsch. (k. vollen Tage)", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Unexcused},
                    New AbsenceKey() With {.Key = "FR", .Title = "Freistellung im Rahmen sonst. flexibler AZ-Regelungen", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.YesThreeMonthPeriod, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "FS", .Title = "Fehlstunden unbezahlt (keine vollen Tage)", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "FU", .Title = "Fehltag unentschuldigt", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesUnpaidLeave, .UnpaidAbsence = UnpaidAbsenceMode.Unexcused},
                    New AbsenceKey() With {.Key = "GR", .Title = "Grund- bzw. freiwilliger Wehrdienst", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "K", .Title = "Krankheit (Lohnfortzahlung)", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "K6", .Title = "Krankheit mit Kranken(tage)geldanspruch", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "KA", .Title = "Ende Bezug Krankengeld/Beginn Bezug Arbeitslosengeld", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "KB", .Title = "Krankheit Betriebsunfall (LFZ)", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "KE", .Title = "Krankengeldende (nach 78 Wochen)", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesOneMonthPeriod, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "KF", .Title = "Krank am Feiertag", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "KG", .Title = "Krank am Feiertag in Höhe Kug (SV durch AG)", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "KK", .Title = "Krank vor Saison-Kug", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesAfterFlexTimeWageRecordWithdrawal, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "KO", .Title = "Krankheit ohne Kranken(tage)geldanspruch", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesOneMonthPeriod, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "KP", .Title = "Kurzzeitige Pflege (bis 10 Tage)", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesUnpaidLeave, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "KS", .Title = "Krankengeld bei witterungsbed. Ausf. (Gerüstbau-Stunden)", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "KT", .Title = "Krankengeld bei witterungsbed. Ausf. (Gerüstbau-Tage)", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "KU", .Title = "Kurzarbeit (Kug)", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "KV", .Title = "Krank während Überbrückungsgeld bei witterungsbed. Ausfall (Gerüstbau)", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "KW", .Title = "Krank nach witterungsbedingtem Ausfall", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "LA", .Title = "Lohnausgleich", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "ME", .Title = "Mehrarbeit", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = False, .AnwStd = True, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "ML", .Title = "Mutterschutzlohn/Beschäftigungsverbot", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "MS", .Title = "Mutterschutzfrist", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "OS", .Title = "Krankengeld bei Organ-/Blut-/Gewebespende ohne EEL", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "PB", .Title = "Vollständige Freistellung für die Betreuung/Begleitung Pflegebedürftiger", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesImmidiateSuspension, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "PE", .Title = "Pflege krankes Kind mit Entgeltfortzahlung", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "PK", .Title = "Pflege krankes Kind mit Kranken(tage)geld", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "PO", .Title = "Pflege krankes Kind ohne Kranken(tage)geld", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesOneMonthPeriod, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "PS", .Title = "Pflegestunden krankes Kind unbez. (k. vollen Tage)", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "PU", .Title = "Pflegeunterstützungsgeld", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "PZ", .Title = "Pflegezeit", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "RA", .Title = "Rechtmäßiger Streik (Tage)", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesIndustrialDispute, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "RH", .Title = "Reha/Kur mit Entgeltfortzahlung", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.YesIndustrialDispute, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "SO", .Title = "Sonstige Stunden/Zulagen", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "ST", .Title = "Sozialstunden", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = True, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "", .Title = "", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "SU", .Title = "Sonderurlaub", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "SZ", .Title = "Studienzeit (dualer Studiengang)", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "U", .Title = "Urlaub", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "U6", .Title = "Krank Betriebsunfall (ohne LFZ)", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "UA", .Title = "Unrechtm. Arbeitskampf", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesUnpaidLeave, .UnpaidAbsence = UnpaidAbsenceMode.Unexcused},
                    New AbsenceKey() With {.Key = "UB", .Title = "Unwiderrufliche bezahlte Freistellung", .SalaryCut = SalaryCutMode.No, .RightToContinuedPay = True, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.No},
                    New AbsenceKey() With {.Key = "UE", .Title = "Übergangsgeld", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "UF", .Title = "Unwiderrufliche unbezahlte Freistellung", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesImmidiateSuspension, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "UU", .Title = "Unbezahlter Urlaub", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.YesUnpaidLeave, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "VG", .Title = "Versorgungsgeld", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "VK", .Title = "Krankengeld/Krankheit vor Kug (Tage)", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "VL", .Title = "Verletztengeld", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "VS", .Title = "Krankstunden vor Kug", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "W1", .Title = "Witt.bed. Ausfall unter 1 Std./Tag", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "WA", .Title = "Winterausfall", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "WD", .Title = "Witterungsbedingter Ausfall Dachdecker", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "WE", .Title = "Wehrübung/Dienstverpflichtung", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "WK", .Title = "Krankheit während Kug", .SalaryCut = SalaryCutMode.Hours, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.No, .UnpaidAbsence = UnpaidAbsenceMode.Excused},
                    New AbsenceKey() With {.Key = "ZD", .Title = "Zivil- bzw. Bundesfreiwilligendienst", .SalaryCut = SalaryCutMode.Days, .RightToContinuedPay = False, .AnwStd = False, .Interruption = MatterOfInterruption.Yes, .UnpaidAbsence = UnpaidAbsenceMode.Excused}
                    }.ToList
            End Get
        End Property

        ''' <summary>
        ''' Checks if the absence is valid
        ''' </summary>
        Public Shared Function IsValidAbsence(absence As String) As Boolean
            ' Delegates to GetValidAbsence, so it follows the same case-insensitive matching and
            ' needs a non-Nothing argument. For example, "uu" is valid because it matches the "UU"
            ' entry.
            Return GetValidAbsence(absence) IsNot Nothing
        End Function

        ''' <summary>
        ''' Returns the absence
        ''' </summary>
        Public Shared Function GetValidAbsence(absence As String) As AbsenceKey
            ' Compares both sides upper-cased, so the match ignores case. For example, "kf" and
            ' "KF" both return the "Krank am Feiertag" entry. The argument must not be Nothing,
            ' because ToUpper is called on it. Returns Nothing when no key matches.
            Return ValidAbsences.Where(Function(x) x.Key.ToUpper() = absence.ToUpper()).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Is Holiday
        ''' </summary>
        Public Shared Function IsHoliday(absence As String) As Boolean
            ' The null-conditional yields Nothing for an unknown key. In Visual Basic, comparing
            ' Nothing with "SU", "U" or "UU" is False, so unknown keys fall through to Return
            ' False instead of throwing.
            Dim holiday = GetValidAbsence(absence)?.Key
            ' Only these three keys count as holidays. ExportAbsences uses this to allow day
            ' counts in half-day steps for them, such as "u" with 1.5, instead of the 0.01 to 1
            ' range used for other keys.
            If holiday = "SU" OrElse holiday = "U" OrElse holiday = "UU" Then Return True
            Return False
        End Function
    End Class
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Creates a new parameter object.
    ''' </summary>
    Public Sub New()
        ' Runs first so that every delimiter and format property is set before the export format
        ' and cost settings below, and before any file is written. A False result aborts
        ' construction.
        If DefineDelimiters() = False Then
            Throw New Exception("Error defining delimiters.")
        End If

        ' Cost center and cost unit are marked as supported but not in use by default. Export
        ' reads UseCostCenterId and UseCostUnitId at run time to decide whether the matching
        ' columns are added to _fields.
        ExportFormat = ExportParameter.ExportFormatEnum.LohnUndGehalt
        CostCenterIdSupported = True
        CostUnitIdSupported = True
        UseCostCenterId = ExportParameter.UseEnum.SupportedDontUse
        UseCostUnitId = ExportParameter.UseEnum.SupportedDontUse
        ' The data file is written with ASCII encoding, while the definition file uses
        ' ConfigurationFileEncoding, which is set outside this class.
        DataFileEncoding = System.Text.Encoding.ASCII
    End Sub
#End Region

#Region "Definition file"
    ''' <summary>
    ''' Definiert Trennzeichen
    ''' </summary>
    ''' <returns></returns>
    Public Function DefineDelimiters() As Boolean Implements IExportParameterCommands.DefineDelimiters
        '----  Definition Trennzeichen Werttabelle
        FieldDelimiters = New List(Of ExportParameter.DelimiterEnum) From {DelimiterEnum.Semicolon, DelimiterEnum.Tabulator, DelimiterEnum.Space, DelimiterEnum.Comma, DelimiterEnum.Other}
        ' The first list entry is the default, so the field delimiter starts as semicolon. Callers
        ' may later pick any other entry from FieldDelimiters.
        FieldDelimiter = FieldDelimiters.First()
        ' OtherFieldDelimiter is seeded with the character for the default delimiter, so the
        ' "Anderes Trennzeichen" line of the definition file always has a value.
        OtherFieldDelimiter = GetChar(FieldDelimiters.First())

        '----  Definition Satztrennzeichen
        RecordDelimiters = New List(Of ExportParameter.DelimiterEnum) From {DelimiterEnum.EnterReturn, DelimiterEnum.Tabulator, DelimiterEnum.Space, DelimiterEnum.Comma, DelimiterEnum.Semicolon}
        ' Records default to EnterReturn. The trailing-delimiter trim in Export strips both CR and
        ' LF for this setting.
        RecordDelimiter = RecordDelimiters.First()

        ' Only None is offered, so text fields are never wrapped in quote characters.
        TextDelimiters = New List(Of ExportParameter.DelimiterEnum) From {DelimiterEnum.None}
        TextDelimiter = TextDelimiters.First()

        CommentsAllowed = False
        CommentChar = GetChar(DelimiterEnum.None)
        ' Numbers use a comma as the decimal separator and dates use a slash. Both characters are
        ' written into the definition file as Zahlenkomma and Datumstrennzeichen.
        DecimalPointDelimiter = GetChar(DelimiterEnum.Comma)
        DatePartDelimiter = GetChar(DelimiterEnum.Slash)
        RemoveApostrophe = True
        ' Sets full dates to day-month-year, month values to the first day of the month, and year
        ' values to the first of January.
        FullDateFormat = DateFormatEnum.FormatDDMMYYYY
        MonthYearFormat = DateFormatEnum.Format01MMYYYY
        YearFormat = DateFormatEnum.Format0101YYYY

        ' Every path in the shown code returns True, and the constructor treats False as a
        ' failure.
        Return True
    End Function
#End Region

#Region "Data file"
    ''' <summary>
    ''' A single buffer is shared by CreateHeader, ExportAbsences and ExportWageTypes. CreateHeader
    ''' clears it, so the header must be written before any rows, and calling it again discards
    ''' earlier rows.
    ''' </summary>
    Private _lines As New StringBuilder
    ''' <summary>
    ''' The order of this list is the column order of every data row and the FeldN numbering in the
    ''' definition file. Export may append the cost-center and cost-unit names, so the list can grow
    ''' or shrink between runs of the same instance.
    ''' </summary>
    Private _fields As List(Of String) = { _
            STR_Personalnummer, _
            STR_Kalendertag, _
            STR_Ausfallschlüssel, _
            STR_Lohnartennummer, _
            STR_Stundenanzahl, _
            STR_Tagesanzahl, _
            STR_Wert _
         }.ToList

    ''' <summary>
    ''' Used when the caller passes Nothing for the options. Every TryGetValue on it then fails, so
    ''' each model result is exported as a plain value row.
    ''' </summary>
    Private Shared ReadOnly EMPTY_OPTIONS As New Dictionary(Of Guid, ModelExportOptions)

    Private Const STR_Personalnummer As String = "Personalnummer"
    Private Const STR_Kalendertag As String = "Kalendertag"
    Private Const STR_Ausfallschlüssel As String = "Ausfallschlüssel"
    Private Const STR_Lohnartennummer As String = "Lohnartennummer"
    Private Const STR_Stundenanzahl As String = "Stundenanzahl"          'De: Variable numerische Werte: ohne besondere Formatierung
    Private Const STR_Tagesanzahl As String = "Tagesanzahl"              'De: Variable numerische Werte: ohne besondere Formatierung
    Private Const STR_Wert As String = "Wert"                            'De: Variable numerische Werte: ohne besondere Formatierung
    ''' <summary>
    ''' Rows add an extra empty column for either of these names only when _fields contains that
    ''' name.
    ''' </summary>
    Private Const STR_AbweichenderFaktor As String = "Abweichender Faktor"               'En: Variable numerische Werte: ohne besondere Formatierung
    Private Const STR_AbweichendeLohnveränderung As String = "Abweichende Lohnveränderung" 'En: Variable numerische Werte: ohne besondere Formatierung
    ''' <summary>
    ''' Export appends these two names to the end of _fields when cost centers or cost units are in
    ''' use, so their columns always follow the Wert column.
    ''' </summary>
    Private Const STR_Kostenstellennummer As String = "Kostenstellennummer"
    Private Const STR_Kostenträger As String = "Kostenträger"

    ''' <summary>
    ''' Erstellt den Dateinamen der Datendatei
    ''' </summary>
    ''' <returns></returns>
    Public Function CreateFileName() As String Implements IExportParameterCommands.CreateFileName
        ' Zero-pads the year to four digits and the month to two. For example, client 123 in month
        ' 3 gives "LoGe_123_<yyyy>_03.txt". The definition file reuses this name with an .ini
        ' extension.
        Return $"LoGe_{ClientNumber}_{Year:0000}_{Month:00}.txt"
    End Function

    ''' <summary>
    ''' Maps a field delimiter to the German word written into the definition file. EnterReturn,
    ''' None and any other value are rejected with ArgumentOutOfRangeException, so the definition
    ''' file cannot declare a line break as a field separator.
    ''' </summary>
    Public Shared Function GetStringFieldDelimiter(delimiter As DelimiterEnum) As String
        Select Case delimiter
            Case DelimiterEnum.Tabulator
                Return "Tabulator"
            Case DelimiterEnum.Space
                Return "Leerzeichen"
            Case DelimiterEnum.Comma
                Return "Komma"
            Case DelimiterEnum.Semicolon
                Return "Strichpunkt"
            Case DelimiterEnum.Other
                Return "Anderes Trennzeichen"
            Case Else
                Throw New ArgumentOutOfRangeException($"Lohn und Gehalt unterstützt das Feldtrennzeichen {delimiter} nicht.")
        End Select
    End Function

    ''' <summary>
    ''' Maps a record delimiter to its definition-file word. Other, None and anything else throw, so
    ''' a custom character is accepted only as a field delimiter.
    ''' </summary>
    Public Shared Function GetStringRecordDelimiter(delimiter As DelimiterEnum) As String
        Select Case delimiter
            Case DelimiterEnum.Tabulator
                Return "Tabulator"
            Case DelimiterEnum.EnterReturn
                Return "Enter/Return"
            Case DelimiterEnum.Space
                Return "Leerzeichen"
            Case DelimiterEnum.Comma
                Return "Komma"
            Case DelimiterEnum.Semicolon
                Return "Strichpunkt"
            Case Else
                Throw New ArgumentOutOfRangeException($"Lohn und Gehalt unterstützt das Satztrennzeichen {delimiter} nicht.")
        End Select
    End Function

    ''' <summary>
    ''' Defintionsdatei auf Ableitung erweitern
    ''' </summary>
    Public Function CreateDefinitionFile() As Boolean Implements IExportParameterCommands.CreateDefinitionFile
        Try
            Dim definitionFileSb As New StringBuilder

            ' A shared character for fields and records would make rows impossible to split, so
            ' this is checked before anything is built or saved.
            If FieldDelimiter = RecordDelimiter Then Throw New Exception("Satztrennzeichen und Feldtrennzeichen müssen unterschiedlich sein.")
            definitionFileSb.AppendLine("[Allgemein]")
            definitionFileSb.AppendLine()
            ' The count comes from _fields, so it includes any cost columns that Export added just
            ' before this call.
            definitionFileSb.AppendLine($"Feldanzahl = {_fields.Count}")
            definitionFileSb.AppendLine($"Feldtrennzeichen = {GetStringFieldDelimiter(FieldDelimiter)}")
            definitionFileSb.AppendLine($"Satztrennzeichen = {GetStringRecordDelimiter(RecordDelimiter)}")
            ' Written even when the field delimiter is not Other.
            definitionFileSb.AppendLine($"Anderes Trennzeichen = {OtherFieldDelimiter}")
            definitionFileSb.AppendLine($"Zahlenkomma = {DecimalPointDelimiter}")
            definitionFileSb.AppendLine($"Datumstrennzeichen = {DatePartDelimiter}")
            definitionFileSb.AppendLine()

            definitionFileSb.AppendLine("[Feldinhalt]")
            definitionFileSb.AppendLine()

            For Each field In _fields
                ' IndexOf gives the position of the first match, which is correct here because all
                ' field names in _fields are distinct. For example, the third entry is written as
                ' "Feld3 = Ausfallschlüssel".
                definitionFileSb.AppendLine($"Feld{_fields.IndexOf(field) + 1} = {field}")
            Next

            definitionFileSb.AppendLine()
            definitionFileSb.AppendLine("[Konvertierungsregel] ; wird zur Zeit nicht unterstützt")
            definitionFileSb.AppendLine()

            ' Saves next to the data file under the same base name with an .ini extension. The
            ' return value of Save becomes the result of this method.
            Return ExportParameter.Save(Path.Combine(OutputFolder, $"{Path.GetFileNameWithoutExtension(CreateFileName)}.ini"), definitionFileSb, ConfigurationFileEncoding)

        Catch ex As Exception
            ' Any failure, including the delimiter conflict above, propagates to Export.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Erstellt den Kopfsatz auf Datendatei
    ''' </summary>
    ''' <returns></returns>
    Public Function CreateHeader() As Boolean Implements IExportParameterCommands.CreateHeader
        Try
            ' Clears the buffer so each export starts from the header. Rows left over from a
            ' previous run are discarded.
            _lines.Clear()
            _lines.Append($"{TaxConsultantNumber}")
            _lines.Append($"{GetChar(FieldDelimiter)}{ClientNumber}")
            ' Writes month then year with the date-part delimiter between them. For example, month
            ' 3 with a slash delimiter gives "03/" followed by the four-digit year.
            _lines.Append($"{GetChar(FieldDelimiter)}{Month:00}{DatePartDelimiter}{Year:0000}")
            ' With external employee ids, the header gets a fourth field whose content is a space
            ' followed by x. Without them the header has three fields. AppendLine ends the header
            ' with the environment newline either way.
            _lines.AppendLine($"{If(UseExternalEmployeeIds, $"{GetChar(FieldDelimiter)} x", String.Empty)}")
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Erstellt den Exportsatz auf Datendatei
    ''' </summary>
    Public Function Export(settlements As IEnumerable(Of Settlement), modelResults As IEnumerable(Of ModelResult), exportOptions As Dictionary(Of Guid, ModelExportOptions)) As Boolean Implements IExportParameterCommands.Export
        ' The steps run in a fixed order: folder and file name, column list, definition file,
        ' header, one block of rows per settlement, trim, save. The definition file must come
        ' after the column list is settled, and the header must come before any rows.
        CreateOutputFolder()
        Dim fileName As String = GetFullFileName(CreateFileName)

        ' Adds or removes the cost-center column so that _fields matches the current setting even
        ' when the same instance is reused with different settings.
        If UseCostCenterId = UseEnum.SupportedUse Then
            If Not _fields.Contains(STR_Kostenstellennummer) Then _fields.Add(STR_Kostenstellennummer)
        Else
            If _fields.Contains(STR_Kostenstellennummer) Then _fields.Remove(STR_Kostenstellennummer)
        End If

        ' Does the same for the cost-unit column. When both are in use, the cost center comes
        ' before the cost unit because of the order of these two blocks.
        If UseCostUnitId = UseEnum.SupportedUse Then
            If Not _fields.Contains(STR_Kostenträger) Then _fields.Add(STR_Kostenträger)
        Else
            If _fields.Contains(STR_Kostenträger) Then _fields.Remove(STR_Kostenträger)
        End If

        ' Only writes an .ini file. If a later step throws, the data file is not saved but this
        ' definition file stays on disk.
        If Not CreateDefinitionFile() Then Throw New Exception("Definition file could not be created.")
        If Not CreateHeader() Then Throw New Exception("Header could not be created.")
        ' Lets the row writers call TryGetValue without null checks.
        If exportOptions Is Nothing Then exportOptions = EMPTY_OPTIONS

        For Each settlement In settlements

            Try
                ' A settlement that fails stops the whole export; nothing is saved.
                If Not Export(settlement, modelResults, exportOptions) Then Throw New Exception($"Error while exporting data {settlement.EmployeeFirstName} {settlement.EmployeeLastName}")
            Catch ex As Exception
                ' Wraps the failure with the employee's first and last name so the message shows
                ' which settlement failed. The original exception is kept as the inner exception.
                Throw New Exception($"Error while exporting data {settlement.EmployeeFirstName} {settlement.EmployeeLastName}", ex)
            End Try
        Next

        ' For EnterReturn both CR and LF count as trailing delimiters. For any other choice only
        ' its single character counts.
        Dim recordDelimiters As Char() = If(RecordDelimiter = DelimiterEnum.EnterReturn,
            New Char() {ControlChars.Cr, ControlChars.Lf},
            New Char() {GetChar(RecordDelimiter)})

        ' Strips trailing record delimiter characters from the end of the whole buffer once all
        ' settlements are written. The loop also ends when the buffer is empty, so nothing is
        ' indexed at length zero.
        While _lines.Length > 0
            Dim c = _lines(_lines.Length - 1)

            If Not recordDelimiters.Contains(c) Then
                Exit While
            End If

            _lines.Length -= 1
        End While

        ' Saves the trimmed buffer with DataFileEncoding, which is ASCII by default. The result of
        ' Save is the result of the export.
        Return ExportParameter.Save(fileName, _lines, DataFileEncoding)
    End Function

    Private Function Export(settlement As Settlement, modelResults As IEnumerable(Of ModelResult), exportOptions As Dictionary(Of Guid, ModelExportOptions)) As Boolean
        ' Both row writers receive the same employee id, and each of them validates it.
        Dim employeeId = GetEmployeeId(settlement)
        ' Keeps only results of this settlement's batch and employment that have a non-zero wage
        ' type key, ordered by ModelSortId and then ModelName. The query is deferred, so it is
        ' evaluated again by each of the two writers below.
        Dim results = modelResults.Where(Function(m) m.BatchId = settlement.BatchId AndAlso m.EmploymentId = settlement.EmploymentId AndAlso m.ModelWageTypeKey <> 0).OrderBy(Function(m) m.ModelSortId).ThenBy(Function(m) m.ModelName).Select(Function(m) m)

        ' For each employee, absence rows are written before wage-type rows.
        ExportAbsences(employeeId, results)
        ExportWageTypes(employeeId, results, exportOptions)

        Return True
    End Function

    Private Sub ExportWageTypes(employeeId As String, results As IEnumerable(Of ModelResult), exportOptions As Dictionary(Of Guid, ModelExportOptions))
        CheckValidEmployeeId(employeeId)
        Dim currentOptions As ModelExportOptions = Nothing
        For Each modelResult In results

            ' A result is written when no options exist for its model or when its target is the
            ' payroll program. A failed TryGetValue sets currentOptions to Nothing, so the
            ' fieldType line below falls back to NonAbsence.
            If Not exportOptions.TryGetValue(modelResult.ModelId, currentOptions) OrElse currentOptions.Target = ModelTargets.PayrollProgram Then
                ' Rejects values outside plus or minus 9999999.99 before any part of the row is
                ' appended.
                CheckValidValue(modelResult.Value)
                Dim fieldType = If(currentOptions?.FieldType, ModelExportFieldTypes.NonAbsence)

                _lines.Append(AppendField(employeeId))   'Personalnummer
                _lines.Append(GetChar(FieldDelimiter))
                _lines.Append(AppendField(String.Empty))       'Kalendertag
                _lines.Append(GetChar(FieldDelimiter))
                Dim absenceKeyText As String
                Select Case modelResult.ModelSummaryType
                    ' Every summary type takes this branch, so wage-type rows leave the absence
                    ' key column empty.
                    Case Else
                        absenceKeyText = String.Empty
                End Select
                _lines.Append(AppendField(absenceKeyText))      'Ausfallschlüssel
                _lines.Append(GetChar(FieldDelimiter))
                ' Validates the key before it is written. A result with key 6500, for example,
                ' throws here after the first three columns are already in the buffer; the
                ' exception propagates and the buffer is not saved.
                CheckValidWageTypeKey(modelResult.ModelWageTypeKey)
                _lines.Append(AppendField(modelResult.ModelWageTypeKey))
                _lines.Append(GetChar(FieldDelimiter))
                ' The value goes into exactly one of the hours, days or value columns, chosen by
                ' fieldType. For example, a DayValue result of 2 fills Tagesanzahl and leaves
                ' Stundenanzahl and Wert empty. A field type other than these three leaves all
                ' three columns empty.
                _lines.Append(If(fieldType = ModelExportFieldTypes.HourValue, AppendField(CDbl(modelResult.Value)), AppendField(String.Empty)))
                _lines.Append(GetChar(FieldDelimiter))
                _lines.Append(If(fieldType = ModelExportFieldTypes.DayValue, AppendField(CDbl(modelResult.Value)), AppendField(String.Empty)))
                _lines.Append(GetChar(FieldDelimiter))
                _lines.Append(If(fieldType = ModelExportFieldTypes.NonAbsence, AppendField(CDbl(modelResult.Value)), AppendField(String.Empty)))
                ' Each optional column is written only if its name is in _fields, so the number of
                ' delimiters per row equals _fields.Count minus one.
                If _fields.Contains(STR_AbweichenderFaktor) Then
                    _lines.Append(GetChar(FieldDelimiter))
                    _lines.Append(AppendField(String.Empty))
                End If
                If _fields.Contains(STR_AbweichendeLohnveränderung) Then
                    _lines.Append(GetChar(FieldDelimiter))
                    _lines.Append(AppendField(String.Empty))
                End If
                If _fields.Contains(STR_Kostenstellennummer) Then
                    _lines.Append(GetChar(FieldDelimiter))
                    ' The cost columns carry the result's own cost center and cost unit ids.
                    _lines.Append(AppendField(modelResult.CostcenterId))
                End If
                If _fields.Contains(STR_Kostenträger) Then
                    _lines.Append(GetChar(FieldDelimiter))
                    _lines.Append(AppendField(modelResult.CostUnitId))
                End If
                ' Ends the row with the environment newline. The final one is stripped by the trim
                ' in Export.
                _lines.AppendLine()
            End If
        Next modelResult

    End Sub

    ''' <summary>
    ''' Writes one row per used absence of each result, so a result with three absences on different
    ''' days yields three rows. This runs on the same filtered results as the wage-type rows.
    ''' </summary>
    Private Sub ExportAbsences(employeeId As String, modelResults As IEnumerable(Of ModelResult))
        CheckValidEmployeeId(employeeId)
        For Each modelResult In modelResults
            For Each absence In modelResult.UsedAbsences
                ' Absences without an export name or with a value of zero produce no row.
                If String.IsNullOrWhiteSpace(absence.AbsenceTypeExportName) OrElse absence.Value = 0 Then Continue For

                '       Personalnummer
                _lines.Append(AppendField(employeeId))
                _lines.Append(GetChar(FieldDelimiter))


                ' validate absencekey
                If Not ExportParameterLohnUndGehalt.AbsenceKey.IsValidAbsence(absence.AbsenceTypeExportName) Then
                    ' The Personalnummer field is already in the buffer when this throws. The
                    ' exception leaves through Export, which never saves a partially built buffer.
                    Throw New Exception($"Unbekannter Ausfallschlüssel  {absence.AbsenceTypeExportName}. Lohn & Gehalt hat eine feste Liste von Ausfallschlüsseln.")
                End If

                Dim absenceKey As AbsenceKey = AbsenceKey.GetValidAbsence(absence.AbsenceTypeExportName)
                ' A matched key with text marks the row as a day entry. That causes the calendar
                ' day, hours and days columns to be filled and validated; otherwise they are left
                ' empty.
                Dim isDayEntry As Boolean = Not String.IsNullOrWhiteSpace(absenceKey.Key)

                '       Kalendertag
                Dim calendarDay As String = If(isDayEntry, absence.AbsenceDay.Day.ToString(), String.Empty)
                _lines.Append(AppendField(calendarDay))
                _lines.Append(GetChar(FieldDelimiter))
                '       Ausfallschlüssel
                _lines.Append(AppendField(absenceKey.Key))
                _lines.Append(GetChar(FieldDelimiter))
                '       Lohnartennummer
                _lines.Append(String.Empty)
                _lines.Append(GetChar(FieldDelimiter))
                '       Stundenanzahl 

                If isDayEntry Then
                    ' The same absence value is written as both hours and days. It therefore has
                    ' to pass this hours range and also the days rule below.
                    If CDbl(absence.Value) < 0.01 Or absence.Value > 24 Then
                        Throw New Exception($"Stundenanzahl ({absence.Value:0.00}) darf nur von 0,01 bis 24,00 Stunden sein.")
                    End If
                    _lines.Append(AppendField(CDbl(absence.Value)))
                Else
                    _lines.Append(AppendField(String.Empty))
                End If

                _lines.Append(GetChar(FieldDelimiter))
                '       Tagesanzahl
                ' prüfung der Halb- oder Ganztage
                If isDayEntry Then
                    ' Formatting to two decimals lets the half-day rule check the last two digits
                    ' regardless of the culture's decimal separator. For example, 1.5 becomes
                    ' "1.50" and passes, while 0.25 becomes "0.25" and fails.
                    Dim valueText As String = absence.Value.ToString("0.00")
                    ' For the holiday keys, whole or half days of any size are allowed, so "U"
                    ' with 8 passes both checks. For any other key the value must also be between
                    ' 0.01 and 1, so "K" with 8 passes the hours check but throws here.
                    If AbsenceKey.IsHoliday(absence.AbsenceTypeExportName) Then
                        If Not valueText.EndsWith("50") AndAlso Not valueText.EndsWith("00") Then
                            Throw New Exception($"Urlaubstage ({absence.Value:0.00}) dürfen nur ganze oder halbe Tage sein.")
                        End If
                    ElseIf CDbl(absence.Value) < 0.01 Or absence.Value > 1 Then
                        Throw New Exception($"Tageanzahl ({absence.Value:0.00}) darf nur von 0,01 bis 1,00 Tage sein.")
                    End If

                    _lines.Append(AppendField(CDbl(absence.Value)))
                Else
                    _lines.Append(AppendField(String.Empty))
                End If

                _lines.Append(GetChar(FieldDelimiter))
                ' Wert 
                _lines.Append(String.Empty)

                ' The optional trailing columns are written empty but still delimited, so absence
                ' rows have the same column count as wage-type rows and as the definition file.
                If _fields.Contains(STR_AbweichenderFaktor) Then      'Abweichender Faktor
                    _lines.Append(GetChar(FieldDelimiter))
                    _lines.Append(String.Empty)
                End If
                If _fields.Contains(STR_AbweichendeLohnveränderung) Then 'Abweichende Lohnveränderung
                    _lines.Append(GetChar(FieldDelimiter))
                    _lines.Append(String.Empty)
                End If
                If _fields.Contains(STR_Kostenstellennummer) Then
                    _lines.Append(GetChar(FieldDelimiter))
                    _lines.Append(String.Empty)
                End If
                If _fields.Contains(STR_Kostenträger) Then
                    _lines.Append(GetChar(FieldDelimiter))
                    _lines.Append(String.Empty)
                End If
                ' Ends the absence row. The last line break in the buffer is removed later by the
                ' trim in Export.
                _lines.AppendLine()
            Next absence
        Next modelResult
    End Sub

    Private Sub CheckValidEmployeeId(employeeId As String)
        ' External ids are not checked here. Internal ids must be numeric and lie between 1 and
        ' 99999; for example, "00042" passes as 42, while "0" and "100000" throw.
        If Not UseExternalEmployeeIds Then
            If Not IsNumeric(employeeId) Then Throw New ArgumentOutOfRangeException($"EmployeeId {employeeId} must be numeric.")
            If CInt(employeeId) < 1 OrElse CInt(employeeId) > 99999 Then
                Throw New ArgumentOutOfRangeException($"EmployeeId {employeeId} must be in the range of 1 to 99999.")
            End If
        End If
    End Sub

    Private Sub CheckValidWageTypeKey(wageTypeKey As Integer)
        ' Accepts keys from 1 to 5999 and from 8000 to 9999. Zero, negative values and the block
        ' from 6000 to 7999 throw; for example, 7000 is rejected.
        If Not (wageTypeKey >= 1 And wageTypeKey <= 5999) AndAlso Not (wageTypeKey >= 8000 And wageTypeKey <= 9999) Then
            Throw New ArgumentOutOfRangeException($"WageTypeKey {wageTypeKey} must be in the range of 1 to 5999 or 8000 to 9999.")
        End If
    End Sub

    Private Sub CheckValidValue(value As Decimal)
        ' Converts to Double and accepts values from -9999999.99 to 9999999.99 inclusive. For
        ' example, 10000000 throws.
        If CDbl(value) < -9999999.99 OrElse CDbl(value) > 9999999.99 Then
            Throw New ArgumentOutOfRangeException($"Value {value} must be in the range of -9.999.999.999,99 to 9.999.999.999,99. For some wage types this may differ e.g. -744,00 to 744,00.")
        End If
    End Sub

#End Region

End Class
End Namespace
