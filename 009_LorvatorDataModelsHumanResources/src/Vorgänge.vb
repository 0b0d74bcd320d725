''' <summary>
''' Holds one Guid-keyed record with text, number, date and decimal fields, optional Guid links and
''' navigation references, three of them collections that the constructor starts as empty HashSets.
''' CopyFrom overwrites 22 scalar fields of this instance with those of the given instance. It
''' leaves VorgangUID and every reference and collection untouched, so the target keeps its own key
''' and related items. A Nothing argument raises a NullReferenceException on the first read.
''' Nullable fields are copied as they stand, so an empty value in the source also clears the value
''' here.
''' </summary>
Public Class Vorgänge

    Public Sub New()
        Me.Mahnungen = New HashSet(Of Mahnungen)
        Me.Versandinfos = New HashSet(Of Versandinfos)
        Me.Vorgangspositionen = New HashSet(Of Vorgangspositionen)

    End Sub

    Public Sub CopyFrom(ByVal process As Vorgänge)
        Me.BezahltAm = process.BezahltAm
        Me.Datum = process.Datum
        Me.FussText = process.FussText
        Me.GruppeUID = process.GruppeUID
        Me.IdPräfix = process.IdPräfix
        Me.IdSuffix = process.IdSuffix
        Me.KundenbetriebUID = process.KundenbetriebUID
        Me.KundenprojektUID = process.KundenprojektUID
        Me.KundeUID = process.KundeUID
        Me.MwStTyp = process.MwStTyp
        Me.Notiz = process.Notiz
        Me.SkontoProzent = process.SkontoProzent
        Me.SkontoTage = process.SkontoTage
        Me.StartText = process.StartText
        Me.StatusUID = process.StatusUID
        Me.Titel = process.Titel
        Me.Typ = process.Typ
        Me.Vorgangsart = process.Vorgangsart
        Me.VorgangsNr = process.VorgangsNr
        Me.VorgangsSetUID = process.VorgangsSetUID
        Me.Zahlbetrag = process.Zahlbetrag
        Me.Zieltage = process.Zieltage
    End Sub

    Public Property VorgangUID As Guid
    Public Property IdPräfix As String
    Public Property VorgangsNr As Integer
    Public Property IdSuffix As String
    Public Property Typ As Integer
    Public Property Datum As DateTime
    Public Property StartText As String
    Public Property FussText As String
    Public Property Vorgangsart As Integer
    Public Property SkontoTage As Integer
    Public Property SkontoProzent As Nullable(Of Decimal)
    Public Property Zieltage As Integer
    Public Property MwStTyp As Integer
    Public Property StatusUID As Nullable(Of Guid)
    Public Property KundeUID As Guid
    Public Property KundenbetriebUID As Nullable(Of Guid)
    Public Property KundenprojektUID As Nullable(Of Guid)
    Public Property Titel As String
    Public Property Notiz As String
    Public Property BezahltAm As Nullable(Of DateTime)
    Public Property Zahlbetrag As Decimal
    Public Property VorgangsSetUID As Nullable(Of Guid)
    Public Property GruppeUID As Nullable(Of Guid)

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Kunden As Kunden
    Public Overridable Property Kundenbetriebe As Kundenbetriebe
    Public Overridable Property Kundenprojekte As Kundenprojekte
    Public Overridable Property Mahnungen As ICollection(Of Mahnungen)
    Public Overridable Property Versandinfos As ICollection(Of Versandinfos)
    Public Overridable Property Vorgangspositionen As ICollection(Of Vorgangspositionen)
    Public Overridable Property VorgangsSets As VorgangsSets

End Class
