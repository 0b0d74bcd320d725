Imports System.Data.Entity

''' <summary>
''' One voice entry per row, identified by StimmeUID. Sprache, Bezeichnung and SystemBezeichnung
''' are plain strings with no attributes here, so a new instance holds Nothing in each. This
''' class does not check the 32-character limit or the required flag named in the comments
''' below.
''' </summary>
Public Class Stimmen

''' <summary>
''' Primärschlüssel
''' </summary>
''' <value>StimmeUID ist der Primärschlüssel für Stimmen</value>
''' <returns>StimmeUID ist der Primärschlüssel für Stimmen</returns>
''' <remarks>StimmeUID ist der Primärschlüssel für Stimmen</remarks>
Public Property StimmeUID() As System.Guid

    ''' <summary>
    '''  Hier wird gespeichert, in welcher Sprache dieser Datensatz gefordert ist
    ''' </summary>
    ''' <value>Sprache wird als Textfeld gespeichert.</value>
    ''' <returns>Sprache repräsentiert die Stimmen-Sprache</returns>
    ''' <remarks>Sprache verfügt über eine maximale Länge von 32 Zeichen und ist als Pflichtfeld deklariert.</remarks>
Public Property Sprache() As String

    ''' <value>Bezeichnung wird als Textfeld gespeichert.</value>
    ''' <returns>Bezeichnung repräsentiert die Stimmen-Bezeichnung</returns>
    ''' <remarks>Bezeichnung verfügt über eine maximale Länge von 32 Zeichen und ist als Pflichtfeld deklariert.</remarks>
Public Property Bezeichnung() As String

    ''' <value>SystemBezeichnung wird als Textfeld gespeichert.</value>
    ''' <returns>SystemBezeichnung repräsentiert die Stimmen-Systembezeichnung, welche für den Code verwendet wird</returns>
    ''' <remarks>SystemBezeichnung verfügt über eine maximale Länge von 32 Zeichen und ist als Pflichtfeld deklariert.</remarks>
Public Property SystemBezeichnung() As String

End Class
