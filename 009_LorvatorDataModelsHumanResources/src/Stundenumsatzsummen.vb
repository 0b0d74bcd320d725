Imports System.Data.Entity

''' <summary>
''' Hourly sales totals for one day total, split further by Viertel and FuenfMinIntervall. This
''' class stores Zeit but does not compute it, so whoever writes a row must keep Zeit in step
''' with Stunde, TagDifferenz and FuenfMinIntervall. By the formula in its summary, Stunde 14,
''' TagDifferenz 1 and FuenfMinIntervall 4 give 14:15. The same slot with TagDifferenz 2 gives
''' 38:15, a TimeSpan of one day and 14:15, so Zeit can exceed 24 hours. Stunde, Viertel and
''' FuenfMinIntervall are Byte and cannot go negative. The Decimal totals and Integer counts
''' start at zero on a new instance.
''' </summary>
Public Class Stundenumsatzsummen

''' <summary>
''' Primärschlüssel
''' </summary>
''' <value>StundenumsatzUID ist der Primärschlüssel für Stundenumsatzsummen</value>
''' <returns>StundenumsatzUID ist der Primärschlüssel für Stundenumsatzsummen</returns>
''' <remarks>StundenumsatzUID ist der Primärschlüssel für Stundenumsatzsummen</remarks>
Public Property StundenumsatzUID() As System.Guid

    ''' <value>TagesumsatzUID wird als UniqueIdentifier (Guid) gespeichert.</value>
    ''' <returns>TagesumsatzUID ist der Fremdschlüssel für Tagesumsatzsummen</returns>
    ''' <remarks>TagesumsatzUID hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property TagesumsatzUID() As System.Guid

    ''' <value>Stunde wird als Integerfeld gespeichert.</value>
    ''' <returns>Stunde repräsentiert die Stundenumsatzsummen-Stunde</returns>
    ''' <remarks>Stunde ist als Pflichtfeld deklariert.</remarks>
Public Property Stunde() As Byte

    ''' <summary>
    '''  Steuert, ob die aktuell vorhandenen Datensätze als Tages-, Monats- oder Jahressumme zu betrachten sind
    ''' </summary>
    ''' <value>TagDifferenz wird als Zahlfeld gespeichert.</value>
    ''' <returns>TagDifferenz repräsentiert das Stundenumsatzsummen-Tag</returns>
    ''' <remarks>TagDifferenz ist als Pflichtfeld deklariert.</remarks>
Public Property TagDifferenz() As Short

    ''' <summary>
    '''  Speichert die Viertelstunde, in der der in diesem Datensatz zusammengefasste Umsatz hochgeladen wurde
    ''' </summary>
    ''' <value>Viertel wird als Zahlfeld gespeichert.</value>
    ''' <returns>Viertel repräsentiert die Stundenumsatzsummen-Viertel</returns>
    ''' <remarks>Viertel ist als Pflichtfeld deklariert.</remarks>
Public Property Viertel() As Byte

    ''' <summary>
    '''  Speichert die Minutenuntergruppe, in der der in diesem Datensatz zusammengefasste Umsatz hochgeladen wurde
    ''' </summary>
    ''' <value>FuenfMinIntervall wird als Zahlfeld gespeichert.</value>
    ''' <returns>FuenfMinIntervall repräsentiert die Stundenumsatzsummen-FuenfMinIntervall</returns>
    ''' <remarks>FuenfMinIntervall ist als Pflichtfeld deklariert.</remarks>
Public Property FuenfMinIntervall() As Byte

    ''' <summary>
    '''  Ist als errechneter Wert abgespeichert (Stunde + ((TagDifferenz - 1) * 24)):(FuenfMinIntervall - 1) * 5
    ''' </summary>
    ''' <value>Zeit wird als Zeitfeld gespeichert.</value>
    ''' <returns>Zeit repräsentiert die Stundenumsatzsummen-Zeit</returns>
    ''' <remarks>Diese Zeit ist der letztmögliche Zeitpunkt der Enthalten Zeiteinheit</remarks>
Public Property Zeit() As System.TimeSpan

    ''' <summary>
    '''  Der Umsatz, der in der Zeitperiode eingespielt wurde
    ''' </summary>
    ''' <value>BruttoUmsatz wird als Zahlfeld gespeichert.</value>
    ''' <returns>BruttoUmsatz repräsentiert die Stundenumsatzsummen-BruttoUmsatz</returns>
    ''' <remarks>BruttoUmsatz ist als Pflichtfeld deklariert.</remarks>
Public Property BruttoUmsatz() As Decimal

    ''' <value>BruttoLeistung wird als Zahlfeld gespeichert.</value>
    ''' <returns>BruttoLeistung repräsentiert die Stundenumsatzsummen-BruttoLeistung</returns>
    ''' <remarks>BruttoLeistung ist als Pflichtfeld deklariert.</remarks>
Public Property BruttoLeistung() As Decimal

    ''' <summary>
    '''  Der Umsatz abzüglich aller Nachlässe, Rabatte und Provisionen
    ''' </summary>
    ''' <value>NettoUmsatz wird als Zahlfeld gespeichert.</value>
    ''' <returns>NettoUmsatz repräsentiert die Stundenumsatzsummen-NettoUmsatz</returns>
    ''' <remarks>NettoUmsatz ist als Pflichtfeld deklariert.</remarks>
Public Property NettoUmsatz() As Decimal

    ''' <value>NettoLeistung wird als Zahlfeld gespeichert.</value>
    ''' <returns>NettoLeistung repräsentiert die Stundenumsatzsummen-NettoLeistung</returns>
    ''' <remarks>NettoLeistung ist als Pflichtfeld deklariert.</remarks>
Public Property NettoLeistung() As Decimal

    ''' <value>UmsatzArtikel wird als Zahlfeld gespeichert.</value>
    ''' <returns>UmsatzArtikel repräsentiert die Stundenumsatzsummen-UmsatzArtikel</returns>
    ''' <remarks>UmsatzArtikel ist als Pflichtfeld deklariert.</remarks>
Public Property UmsatzArtikel() As Integer

    ''' <value>LeistungArtikel wird als Zahlfeld gespeichert.</value>
    ''' <returns>LeistungArtikel repräsentiert die Stundenumsatzsummen-LeistungArtikel</returns>
    ''' <remarks>LeistungArtikel ist als Pflichtfeld deklariert.</remarks>
Public Property LeistungArtikel() As Integer

    ''' <value>Kunden wird als Zahlfeld gespeichert.</value>
    ''' <returns>Kunden repräsentiert die Stundenumsatzsummen-Kunden</returns>
    ''' <remarks>Kunden ist als Pflichtfeld deklariert.</remarks>
Public Property Kunden() As Integer

    ''' <summary>
    ''' Overridable lets Entity Framework replace this with a lazy-loading proxy. The key lives
    ''' in TagesumsatzUID, a non-nullable Guid, so every row is tied to one day total even when
    ''' this navigation is not loaded.
    ''' </summary>
    Public Overridable Property Tagesumsatzsummen() As Tagesumsatzsummen

End Class
