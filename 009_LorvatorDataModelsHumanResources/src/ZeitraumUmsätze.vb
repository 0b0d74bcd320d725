' Holds one flat record per sale and has no behaviour: every member is an auto-implemented
' property, so values are stored exactly as assigned and nothing is computed or checked. Many
' referenced entities, such as till, operator, cost centre, article and its groups, payment way,
' table and room, are carried as both an Integer id and a Guid UID, which the class sets
' independently of each other. Amounts, rates and import details sit alongside them, and the
' single object reference points to an FST_Umsatzbestände instance.
Imports System.ComponentModel.DataAnnotations
Imports HumanResourcesEnums

''' Repräsentiert einen einzelnen Verkauf an einem Tag
''' Da Tag und Artikel feststehen, wird der Verkauf nun zusätzlich zur Stunde und Zahlungsart ausgewertet
''' <summary>
''' One row per sale. Nullable properties may be stored empty; non-nullable ones always get a value,
''' their type's default if left unset.
''' </summary>
Public Class ZeitraumUmsätze
    ''' <summary>
    ''' Nothing in the class assigns this key, so a new instance keeps the Guid default until a
    ''' caller sets it.
    ''' </summary>
    Public Property ZeitraumUmsatzUID As Guid
    Public Property BestandId As Integer
    Public Property QuellTyp As Integer

    Public Property OrderId As Integer?
    Public Property ZahlungId As Integer?

    Public Property Buchungsdatum As Date
    Public Property Zeitpunkt As Date
    Public Property Stunde As Integer
    Public Property Quadrant As Integer
    Public Property Dauer As Integer

    Public Property KasseId As Integer?
    Public Property KasseUID As Guid?
    Public Property BedienerId As Integer?
    Public Property BedienerUID As Guid?
    Public Property BedienerTyp As Integer?
    Public Property KostenstelleId As Integer?
    Public Property KostenstelleUID As Guid?

    Public Property Anzahl As Integer
    Public Property ArtikelId As Integer?
    Public Property ArtikelUID As Guid?
    Public Property Preis As Decimal
    Public Property MwStImHaus As Decimal
    Public Property MwStAusserHaus As Decimal
    Public Property WarengruppeId As Integer?
    Public Property WarengruppeUID As Guid?
    Public Property HauptgruppeId As Integer?
    Public Property HauptgruppeUID As Guid?
    Public Property HauptkategorieId As Integer?
    Public Property HauptkategorieUID As Guid?
    Public Property KategorieId As Integer?
    Public Property KategorieUID As Guid?

    ''' <summary>
    ''' Unlike the UID beside it, the currency id is non-nullable, so an unset currency reads as 0
    ''' rather than Nothing.
    ''' </summary>
    Public Property WährungId As Integer
    Public Property WährungUID As Guid?
    Public Property WährungEURFaktor As Decimal?
    Public Property Bar As Boolean
    Public Property ZahlwegId As Integer?
    Public Property ZahlwegUID As Guid?

    ''' <summary>
    ''' The amount, rate and discount fields are independent stored values: setting BruttoBetrag
    ''' does not update MwStBetrag or NettoBetrag, so whatever fills the row must keep them
    ''' consistent.
    ''' </summary>
    Public Property BruttoBetrag As Decimal
    Public Property BruttoBetragVoided As Decimal
    Public Property BruttoBetragMoved As Decimal
    Public Property BruttoBetragCredit As Decimal
    Public Property MwStSatz As Decimal
    Public Property MwStBetrag As Decimal
    Public Property NettoBetrag As Decimal
    Public Property LeistungBruttoBetrag As Decimal
    Public Property LeistungNettoBetrag As Decimal
    Public Property LeistungMwStBetrag As Decimal
    Public Property RabattSatz As Decimal
    Public Property RabattBetrag As Decimal

    ''' <summary>
    ''' Kept as a plain Integer, so the class accepts any value without a range check.
    ''' </summary>
    Public Property UmsatzArt As Integer

    Public Property FibuKonto As Integer?
    Public Property FibuGegenkonto As Integer?

    Public Property TischId As Integer?
    Public Property TischUID As Guid?
    Public Property TischTyp As Integer?
    Public Property ReservierungId As Integer?
    Public Property ReservierungUID As Guid?
    Public Property BereichId As Integer?
    Public Property KundenId As Integer?
    Public Property RaumKategorieId As Integer?
    Public Property RaumKategorieUID As Guid?
    Public Property RaumGruppeId As Integer?
    Public Property RaumGruppeUID As Guid?
    Public Property RaumId As Integer?
    Public Property RaumUID As Guid?

    Public Property Belegnummer As Integer?
    Public Property Rechnungsnummer As Integer?
    Public Property Betriebsnummer As Integer?
    Public Property Arbeitsplatznummer As Integer?

    Public Property ImportZeitpunkt As Date
    Public Property ImportProgId As Integer
    ''' <summary>
    ''' String is a reference type, so this stays Nothing when unset even though it has no question
    ''' mark.
    ''' </summary>
    Public Property ImportProgVersion As String
    Public Property ImportBenutzerUID As Guid

    Public Property ProtelKontoId As Integer?
    Public Property ProtelKontoUID As Guid?
    Public Property Storniert As Boolean
    Public Property Gästeanzahl As Integer

    ''' <summary>
    ''' The only member that refers to another object; Overridable lets a derived class replace its
    ''' getter and setter.
    ''' </summary>
    Public Overridable Property FST_Umsatzbestände As FST_Umsatzbestände
End Class
