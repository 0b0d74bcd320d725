Imports Models.Repositories

Namespace Cashbook
    ''' <summary>
    ''' Schnittstelle zur Abfrage und Veränderung der Buchungsstapelvorlagen.
    ''' </summary>
    ''' <remarks>
    ''' Schnittstelle zur Abfrage und Veränderung der Buchungsstapelvorlagen.
    ''' </remarks>
    Public Interface IBookingTemplateSetsRepository

        ''' <summary>
        ''' Fügt einen Vorlagensatz zum Repository hinzu.
        ''' </summary>
        ''' <param name="set">Der Satz, welcher hinzugefügt werden soll.</param>
        Sub Add(ByVal [set] As BookingTemplateSet)

        ''' <summary>
        ''' Entfernt einen Vorlagensatz aus dem Repository.
        ''' </summary>
        ''' <param name="set">Der Satz, welcher entfernt werden soll.</param>
        Sub Delete(ByVal [set] As BookingTemplateSet)

        ''' <summary>
        ''' Markiert einen Vorlagensatz als geändert.
        ''' </summary>
        ''' <param name="set">Der Satz, der gesichert werden soll.</param>
        Sub MarkAsChanged(ByVal [set] As BookingTemplateSet)

        ''' <summary>
        ''' Löscht alle Änderungen des Repositories
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert alle Änderungen des Repositories, indem diese in die Datenbank Übertragen werden.
        ''' </summary>
        Sub SaveChanges()


        ''' <summary>
        ''' Gibt die Sätze von Buchungsstapelvorlagen zurück, welche durch die Abfrage selektiert worden sind.
        ''' </summary>
        ''' <param name="query">Die Abfrage, welche die Sätze selektiert</param>
        Function GetSets(ByVal query As IQuery(Of BookingTemplateSet)) As IEnumerable(Of BookingTemplateSet)
    End Interface
End Namespace
