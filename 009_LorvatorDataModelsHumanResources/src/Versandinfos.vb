''' <summary>
''' Records shipment data for a customer: BearbeiterUID, BetriebUID and AbteilungUID references,
''' recipient address fields, a TrackingId, an order date with an optional Versendedatum, and price
''' and MwSt amounts. Navigation properties reach the related records, and CopyFrom overwrites every
''' data field, including the key, from another instance.
''' </summary>
Public Class Versandinfos

#Region " Eigenschaften "
    Property VersandinfoUID As Guid

    Property KundeUID As Guid

    Property BearbeiterUID As Guid

    Property BetriebUID As Guid

    Property AbteilungUID As Guid

    Property AdresseUID As Guid?

    Property TypUID As Guid?

    Property VorgangUID As Guid?

    Property Titel As String

    Property Inhalt As String

    Property Empfänger As String

    Property Zusatz As String

    Property Strasse As String

    Property PLZ As String

    Property Ort As String

    Property TrackingId As String

    Property Bestelldatum As Date

    Property Versendedatum As Date?

    ''' <summary>
    ''' The three amounts are stored independently; nothing here derives one from the others.
    ''' </summary>
    Property PreisBrutto As Single

    Property PreisNetto As Single

    Property MwSt As Single

    Property Notiz As String

#End Region
#Region " Methoden "
    ''' <summary>
    ''' Unlike SystemOrdner.CopyFrom, this also takes the VersandinfoUID key, so both objects end up
    ''' with the same id; navigation properties stay untouched.
    ''' </summary>
    Public Sub CopyFrom(info As Versandinfos)
        If info Is Nothing Then
            Return
        End If
        ' Each leading dot reads from info; the unqualified names on the left are this instance's
        ' properties.
        With info
            AbteilungUID = .AbteilungUID
            AdresseUID = .AdresseUID
            BearbeiterUID = .BearbeiterUID
            Bestelldatum = .Bestelldatum
            BetriebUID = .BetriebUID
            Empfänger = .Empfänger
            Inhalt = .Inhalt
            KundeUID = .KundeUID
            MwSt = .MwSt
            Notiz = .Notiz
            Ort = .Ort
            PLZ = .PLZ
            PreisBrutto = .PreisBrutto
            PreisNetto = .PreisNetto
            Strasse = .Strasse
            Titel = .Titel
            TrackingId = .TrackingId
            TypUID = .TypUID
            VersandinfoUID = .VersandinfoUID
            Versendedatum = .Versendedatum
            VorgangUID = .VorgangUID
            Zusatz = .Zusatz
        End With
    End Sub
#End Region
#Region " Navigationen "
    Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Overridable Property FST_Abteilungen As FST_Abteilungen

    Overridable Property FST_Betriebe As FST_Betriebe

    Overridable Property Typen As Typen

    Overridable Property Kunden As Kunden

    Overridable Property Kundenbetriebe As Kundenbetriebe

    Overridable Property Vorgänge As Vorgänge

#End Region
End Class
