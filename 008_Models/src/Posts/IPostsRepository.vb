' Declares post storage where posts hang on a link, a PostLinkType plus an id; root posts and post
' receivers are created through the repository.
Namespace Posts
    Public Interface IPostsDataComponent
        ReadOnly Property Posts As IPostsRepository
    End Interface

    Public Interface IPostsRepository
        Inherits IRepository(Of Post)

        Function GetPosts(linkType As PostLinkType, linkId As Guid) As IList(Of Post)
        ''' <summary>
        ''' Reads posts for many links in one call; since it takes a sequence of pairs, the same
        ''' link type may appear with several ids.
        ''' </summary>
        Function GetPosts(links As IEnumerable(Of KeyValuePair(Of PostLinkType, Guid))) As IList(Of Post)

        Function CreateRootPost(linkType As PostLinkType, linkId As Guid, creatorId As Guid) As Guid
        Function AddPostReceiver(post As Post, employmentId As Guid) As ReceiverEmployment
    End Interface

    Public Enum PostLinkType
        None = 0
        Times = 1
        Plans = 2
        Correction = 3
        Task = 4
        Meeting = 5
        Request = 6
        Absence = 7
        ExpenseClaim = 8
        EmployeeNumber = 9
        WorkItem = 10
        ''' <summary>
        ''' TourPlan and Schedule share the value 2 with Plans, so a stored value cannot tell these
        ''' names apart.
        ''' </summary>
        TourPlan = Plans
        SmartPost = 11
        ''' <summary>
        ''' A time entry's posts hang on one root, seen by the entry's creator and its receiver alike.
        ''' </summary>
        TimeCreator = Times
        TimeReceiver = Times
        Schedule = Plans
    End Enum
End Namespace
