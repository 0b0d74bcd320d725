' Use-request workflow: requests go out singly or in batches, each employment reads and votes on
' its EmploymentUseRequest, and leaders vote on RequestState rows fetched per plan. Votes and
' conversation posts share UseRequestPost. Conversations are read and extended by the request post
' id.
Namespace UseRequests
Public Interface IUseRequestsRepository

    Sub SendUseRequest(ByVal request As SendUseRequestData)

    Sub SendUseRequest(ByVal requests As IEnumerable(Of SendUseRequestData))

    Sub DeleteUseRequest(ByVal planId As Guid, ByVal employmentId As Guid)

    ''' <summary>
    ''' Batch form of the planId and employmentId overload, with each pair carrying two Guids.
    ''' </summary>
    Sub DeleteUseRequest(ByVal requests As IEnumerable(Of KeyValuePair(Of Guid, Guid)))

    Function GetEmploymentUseRequests(ByVal employmentId As Guid) As IEnumerable(Of EmploymentUseRequest)

    Function GetEmploymentUseRequests(ByVal employmentId As Guid, ByVal intervalStart As Date, ByVal intervalEnd As Date) As IEnumerable(Of EmploymentUseRequest)

    Sub AddEmploymentUseRequestReadMark(ByVal request As EmploymentUseRequest, ReadAt As DateTime)

    Sub SetEmploymentUseRequestVote(ByVal request As EmploymentUseRequest, ByVal vote As EmploymentUseRequestVote, Optional ByVal post As UseRequestPost = Nothing)

    Sub AddConversationUseRequestPost(ByVal requestPostId As Guid, ByVal post As UseRequestPost)

    Function GetRequestConversation(ByVal requestPostId As Guid) As IEnumerable(Of UseRequestPost)

    Function GetUseRequestStates(ByVal planId As Guid, ByVal employmentIds As IEnumerable(Of Guid)) As IEnumerable(Of RequestState)

    Sub SetLeaderUseRequestVote(ByVal request As RequestState, ByVal vote As LeaderUseRequestVote, Optional ByVal post As UseRequestPost = Nothing)

    ''' <summary>
    ''' ClearChanges and SaveChanges sit on this repository itself rather than on a unit of work.
    ''' </summary>
    Sub ClearChanges()

    Sub SaveChanges()

End Interface
End Namespace
