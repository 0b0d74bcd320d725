Imports System.Threading.Tasks

Namespace Common.Commands
    ''' <summary>
    ''' Declares a single awaitable operation that takes a post code string and completes with a
    ''' string result; implementers supply the lookup.
    ''' </summary>
    Public Interface ISearchCityByPostCodeCommand

        ''' <summary>
        ''' Asynchronous counterpart to ISearchPostcodeCommad.GetCityFromPostcode.
        ''' </summary>
        Function SearchCityAsync(postCode As String) As Task(Of String)

    End Interface
End Namespace
