Namespace DayChange
''' <summary>
''' Declares all required time methods
''' </summary>
Public Interface IDayChangeTimeRepository

    ''' <summary>
    ''' Load all time for the given businesses, startdate and enddate without deleted times
    ''' </summary>
    ''' <param name="businessIds">unique businessIds</param>
    ''' <param name="startDate">startdate</param>
    ''' <param name="endDate">enddate</param>
    ''' <param name="plans">load plans true/false</param>
    ''' <returns>list of times from repository</returns>
    Function GetTimes(businessIds As IEnumerable(Of Guid), startDate As Date, endDate As Date, Optional plans As Boolean = True) As IEnumerable(Of Time)

    ''' <summary>
    ''' Saves the new booking date in the plan and time couple table
    ''' </summary>
    ''' <param name="changedBookingDates">Combination of timeId and booking date</param>
    Sub ChangePlanBookingDates(changedBookingDates As Dictionary(Of Guid, Date))

End Interface
End Namespace
