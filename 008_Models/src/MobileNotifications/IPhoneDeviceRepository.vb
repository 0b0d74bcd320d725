Namespace MobileNotifications
    ''' <summary>
    ''' Obsolete with the note not to use it anymore. New code should not depend on this repository
    ''' or its device lookups.
    ''' </summary>
    <Obsolete("Nicht mehr verwenden")>
    Public Interface IPhoneDeviceRepository

        Sub Add(device As PhoneDevice)
        Sub Delete(device As PhoneDevice)
        Sub MarkAsChanged(device As PhoneDevice)

        Sub ClearChanges()
        Sub SaveChanges()

        ''' <summary>
        ''' Gibt alle Geräte einer Anstellung zurück
        ''' </summary>
        ''' <param name="employmentId">Die ID der Anstellung.</param>
        ''' <returns>Alle Geräte der Anstellung.</returns>
        Function GetEmploymentDevices(ByVal employmentId As Guid) As IEnumerable(Of PhoneDevice)


    End Interface
End Namespace
