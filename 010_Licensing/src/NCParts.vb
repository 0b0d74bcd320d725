''' <summary>
''' Groups the pieces of one licensing record as plain fields; every integer and date starts at its
''' type's MinValue and the network version at Unbekannt, so fields left unassigned stay
''' recognisable.
''' </summary>
Friend Class NCParts

    Friend Kennung As String
    Friend ProgrammID As Integer = Integer.MinValue
    Friend Kundennummer As Integer = Integer.MinValue
    Friend Magic As Integer = Integer.MinValue
    Friend NetzVersion As Protection.NetzVersionEnum = Protection.NetzVersionEnum.Unbekannt
    Friend ProgrammVersion As Integer = Integer.MinValue
    Friend DongleHigh As Integer = Integer.MinValue
    Friend DongleLow As Integer = Integer.MinValue
    Friend Erstellt As Date = Date.MinValue
    Friend Ablauf As Date = Date.MinValue
    Friend Check As Integer = Integer.MinValue

End Class
