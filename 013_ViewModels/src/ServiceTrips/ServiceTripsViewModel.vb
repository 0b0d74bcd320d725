Imports HumanResourcesEnums
Imports Models.ServiceTrips
Imports ViewModels.Services

Namespace ServiceTrips
    ''' <summary>
    ''' The service trips of a meeting or another link, in the order of their planned start. The
    ''' Predefined* and Selected* values are what the owner presets for a new trip: its day, the
    ''' participants to choose from and the customer and address it goes to.
    ''' </summary>
    Public Class ServiceTripsViewModel
        Inherits LinkedItemsViewModel(Of ServiceTrip)

        Private ReadOnly _dataComponents As IServiceTripsDataComponent

        Public Sub New(dataComponents As IServiceTripsDataComponent, Optional services As IServicesFactory = Nothing)
            _dataComponents = dataComponents
            SetServices(services)
        End Sub

        Public Property PredefinedTripCreationDay As Date
        Public Property PredefinedParticipantSelectionFilter As IEnumerable(Of Guid)
        Public Property SelectedCustomerUID As Guid?
        Public Property SelectedCustomerAddressUID As Guid?

        Public Function LoadServiceTripsAsync(linkTyp As DienstfahrtLinkTypen, linkId As Guid) As Task
            Return LoadItemsAsync(Function() _dataComponents.ServiceTrips.GetServiceTrips(linkTyp, linkId).OrderBy(Function(t) t.StartTimePlan),
                                  Function(s) s.ErrorLoadingServiceTrips)
        End Function

    End Class
End Namespace
