Namespace Feeds
    ''' <summary>
    ''' Typen von Verknüpften Objekten zum Feed.
    ''' </summary>
    <Flags()> _
    Public Enum LinkTypes

        ''' <summary>
        ''' Keine Beziehung.
        ''' </summary>
        None = 0

        ''' <summary>
        ''' Bezug auf ein Meeting.
        ''' </summary>
        Meeting = 1

        ''' <summary>
        ''' Bezug auf einen Kunden.
        ''' </summary>
        Customer = 2

        ''' <summary>
        ''' Bezug auf ein Kundenprojekt.
        ''' </summary>
        CustomerProject = 4

        ''' <summary>
        ''' Bezug auf eine Veranstaltung.
        ''' </summary>
        [Event] = 8

        ''' <summary>
        ''' Bezug auf eine Aufgabe.
        ''' </summary>
        Task = 16

        ''' <summary>
        ''' Bezug auf ein Sprint.
        ''' </summary>
        Sprint = 32
    End Enum
End Namespace
