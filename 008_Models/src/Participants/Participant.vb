Namespace Participants
    ''' <summary>
    ''' Plain data holder with no validation, so any value, including an empty Guid or Nothing for
    ''' strings, is stored as given.
    ''' </summary>
    Public Class Participant
        Public Property Id As Guid
        ''' <summary>
        ''' Paired with ObjectId, which holds the Guid of the object this enum value describes.
        ''' </summary>
        Public Property ObjectTyp As HumanResourcesEnums.ParticipantObjectTyp
        Public Property ObjectId As Guid
        Public Property Type As HumanResourcesEnums.ParticipantType
        Public Property TypeId As Guid
        Public Property TypeName As String
        Public Property TypeColor As Integer
        Public Property Role As HumanResourcesEnums.ParticipantRole
        ''' <summary>
        ''' Nothing here keeps this value unique or ordered.
        ''' </summary>
        Public Property SortId As Integer
        ''' <summary>
        ''' Brackets are needed because Function is a Visual Basic keyword.
        ''' </summary>
        Public Property [Function] As String
    End Class
End Namespace
