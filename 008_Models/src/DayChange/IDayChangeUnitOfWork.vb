Namespace DayChange
''' <summary>
''' Lists all required repositories for the dayChange process
''' </summary>
Public Interface IDayChangeUnitOfWork

    ''' <summary>
    ''' No SaveChanges here. ChangePlanBookingDates on Times saves by itself.
    ''' </summary>
    ReadOnly Property Business As IDayChangeBusinessRepository

    ReadOnly Property Times As IDayChangeTimeRepository

End Interface
End Namespace
