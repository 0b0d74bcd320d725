''' <summary>
''' Holds one booking record. Its GUID and nullable GUID keys sit beside overridable properties for
''' the linked records, alongside its amounts, dates, receipt number parts and flags. Its only logic
''' fills the six Ziffer fields with the place-value digits of the booked amount. UpdateDigits reads
''' Buchungstyp to choose Zugang or Abgang, GetDigits splits that amount into digits, and the
''' matching private method stores them. The digits do not follow later edits by themselves, so
''' callers must call UpdateDigits again after changing the amount or Buchungstyp.
''' </summary>
Public Class Buchungen

    ''' <summary>
    ''' Starts both collection properties as empty HashSets, so a new instance can take added items
    ''' without a null check.
    ''' </summary>
    Public Sub New()
        Buchungen1 = New HashSet(Of Buchungen)()
        Me.Splittbuchungen = New HashSet(Of Splittbuchungen)()
    End Sub

    Public Property BuchungUID As Guid
    Public Property GeldKontoUID As Guid
    Public Property KontoUID As Guid
    Public Property KostenstelleUID As Guid
    Public Property BeschäftigungUID As Guid
    Public Property StatusUID As Nullable(Of Guid)
    Public Property PartnerUID As Nullable(Of Guid)
    Public Property KundeUID As Nullable(Of Guid)
    Public Property ForderungUID As Nullable(Of Guid)
    Public Property VertragUID As Nullable(Of Guid)
    Public Property ErstellerUID As Guid
    Public Property UmbuchungUID As Nullable(Of Guid)
    Public Property LinkUID As Nullable(Of Guid)
    Public Property LinkTyp As Integer
    Public Property BelegDatum As DateTime
    Public Property Buchungsdatum As DateTime
    Public Property Buchungstext As String
    Public Property Zugang As Single
    Public Property Abgang As Single
    Public Property MwStProzent As Single
    Public Property MwSt As Single
    Public Property NettoZugang As Single
    Public Property NettoAbgang As Single
    Public Property LeistungBrutto As Single
    Public Property LeistungMwSt As Single
    Public Property LeistungNetto As Single
    Public Property LeistungDatum As DateTime
    ''' <summary>
    ''' Digit fields written by UpdateDigits, from hundredths (Ziffer02) up to thousands
    ''' (Ziffer1000); ErsteZiffer is not touched by that code.
    ''' </summary>
    Public Property Ziffer1000 As Short
    Public Property Ziffer100 As Byte
    Public Property Ziffer10 As Byte
    Public Property Ziffer1 As Byte
    Public Property Ziffer01 As Byte
    Public Property Ziffer02 As Byte
    Public Property ErsteZiffer As Byte
    Public Property BelegNrPräfix As String
    Public Property BelegNr As Integer
    Public Property BelegNrSuffix As String
    Public Property VelegNrAussteller As String
    Public Property Buchungstyp As Integer
    Public Property Sichtbarkeitslevel As Integer
    Public Property ErstelltAm As DateTime
    Public Property ErstelltProgId As Integer
    Public Property Notiz As String
    Public Property Storniert As Boolean
    Public Property Tagesposition As Short
    Public Property KundenprojektUID As Nullable(Of Guid)
    Public Property VorgangsSetUID As Nullable(Of Guid)
    Public Property PlanZugang As Decimal
    Public Property PlanAbgang As Decimal
    Public Property GLKontoUID As Nullable(Of Guid)
    Public Property Anzahl As Integer
    Public Property Faktor As Single
    Public Property PlanAnzahl As Integer
    Public Property PlanFaktor As Single
    Public Property EventUID As Nullable(Of Guid)
    Public Property TerminUID As Nullable(Of Guid)
    Public Property AbrechnungUID As Nullable(Of Guid)

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property FST_Kostenstellen As FST_Kostenstellen
    Public Overridable Property Partner As Partner
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Buchungen1 As ICollection(Of Buchungen)
    Public Overridable Property Buchungen2 As Buchungen
    Public Overridable Property Forderungen As Forderungen
    Public Overridable Property Geldkonten As Geldkonten
    Public Overridable Property Konten As Konten
    Public Overridable Property Kunden As Kunden
    Public Overridable Property Kundenprojekte As Kundenprojekte
    Public Overridable Property Splittbuchungen As ICollection(Of Splittbuchungen)
    Public Overridable Property VorgangsSets As VorgangsSets
    Public Overridable Property Verträge As Verträge
    Public Overridable Property GLKonten As GLKonten
    Public Overridable Property Events As Events
    Public Overridable Property Kunden1 As Kunden
    Public Overridable Property Termine As Termine
    Public Overridable Property Abrechnungen As Abrechnungen

    ''' <summary>
    ''' A Buchungstyp other than Einnahme or Ausgabe matches no case, so every Ziffer field keeps
    ''' its previous value.
    ''' </summary>
    Public Sub UpdateDigits()
        Select Case CType(Buchungstyp, HumanResourcesEnums.BuchungsTypen)
            Case HumanResourcesEnums.BuchungsTypen.Einnahme
                UpdateDigitsFromIncome()
            Case HumanResourcesEnums.BuchungsTypen.Ausgabe
                UpdateDigitsFomExpenses()
        End Select
    End Sub

    ''' <summary>
    ''' Index 0 of the result is the hundredths digit and index 5 is the thousands digit. For
    ''' example, Zugang 1234.56 gives Ziffer02=6, Ziffer01=5, Ziffer1=4, Ziffer10=3, Ziffer100=2 and
    ''' Ziffer1000=1.
    ''' </summary>
    Private Sub UpdateDigitsFromIncome()
        Dim digits = GetDigits(Zugang)
        Ziffer02 = CByte(digits(0))
        Ziffer01 = CByte(digits(1))
        Ziffer1 = CByte(digits(2))
        Ziffer10 = CByte(digits(3))
        Ziffer100 = CByte(digits(4))
        Ziffer1000 = CShort(digits(5))
    End Sub

    ''' <summary>
    ''' Uses the same index-to-field mapping as the income case, but reads Abgang.
    ''' </summary>
    Private Sub UpdateDigitsFomExpenses()
        Dim digits = GetDigits(Abgang)
        Ziffer02 = CByte(digits(0))
        Ziffer01 = CByte(digits(1))
        Ziffer1 = CByte(digits(2))
        Ziffer10 = CByte(digits(3))
        Ziffer100 = CByte(digits(4))
        Ziffer1000 = CShort(digits(5))
    End Sub

    ''' <summary>
    ''' Returns six digits of the amount counted in hundredths, least significant first.
    ''' </summary>
    Private Function GetDigits(ByVal value As Single) As Integer()
        ' The amount is rounded to two decimals before scaling, so the result is a whole count of
        ' hundredths; for example, 19.99 gives y = 1999.
        Dim y = CLng(Math.Round(CDbl(value), 2) * 100)
        Dim result = New Integer(5) {}
        For i = 0 To 5
            ' Each pass keeps the lowest remaining digit and then drops it from y. After six
            ' passes, anything at ten thousands or above is discarded: 12345.67 gives the digits
            ' 7, 6, 5, 4, 3, 2, so the leading 1 is lost.
            result(i) = CInt(y Mod 10)
            y = CLng(Math.Floor(y / 10))
        Next
        Return result
    End Function

End Class
