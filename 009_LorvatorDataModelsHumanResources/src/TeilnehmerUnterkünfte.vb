' Assigns one participant, given as a type code plus a Guid, to a location for a start-to-end
' span, with a reservation reference and a price.
Option Strict On
Option Explicit On


Public Class TeilnehmerUnterkünfte

    Public Property ZuweisungUID As Guid 'ZuweisungUID
    Public Property LocationUID As Guid 'LocationUID
    ''' <summary>
    ''' The type code is a plain Integer, so TeilnehmerUID alone does not say which kind of record
    ''' it points to.
    ''' </summary>
    Public Property TeilnehmerTyp As Integer 'TeilnehmerTyp
    Public Property TeilnehmerUID As Guid 'TeilnehmerUID
    Public Property ReservierungId As String 'ReservierungId
    Public Property ReservierungInfo As String 'ReservierungInfo
    Public Property Preis As Single 'Preis
    Public Property Startzeit As Date 'Startzeit
    Public Property Endzeit As Date 'Endzeit

    Public Overridable Property Locations As Locations

End Class
