Imports Models.Repositories

Namespace Cashbook
    ''' <summary>
    ''' Schnittstelle zur Abfrage und Veränderung der Buchungsstapelvorlagen.
    ''' </summary>
    ''' <remarks>
    ''' Schnittstelle zur Abfrage und Veränderung der Buchungsstapelvorlagen.
    ''' </remarks>
    Public Interface IBookingTemplatesRepository

        ''' <summary>
        ''' Fügt eine Vorlage zum Repository hinzu.
        ''' </summary>
        ''' <param name="template">Die Vorlage, welche hinzugefügt werden soll.</param>
        Sub Add(ByVal template As BookingTemplate)

        ''' <summary>
        ''' Entfernt eine Vorlage aus dem Repository.
        ''' </summary>
        ''' <param name="template">Die Vorlage, die entfernt werden soll.</param>
        Sub Delete(ByVal template As BookingTemplate)

        ''' <summary>
        ''' Markiert eine Vorlage als geändert.
        ''' </summary>
        ''' <param name="template">Die Vorlage, die gesichert werden soll.</param>
        Sub MarkAsChanged(ByVal template As BookingTemplate)

        ''' <summary>
        ''' Löscht alle Änderungen des Repositories
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert alle Änderungen des Repositories, indem diese in die Datenbank Übertragen werden.
        ''' </summary>
        Sub SaveChanges()


        ''' <summary>
        ''' Gibt die Vorlagen der Muster zurück, welche durch die Abfrage selektiert worden sind.
        ''' </summary>
        ''' <param name="query">Die Abfrage, welche die Vorlagen selektiert</param>
        Function GetTemplates(ByVal query As IQuery(Of BookingTemplate)) As IEnumerable(Of BookingTemplate)
    End Interface
End Namespace
