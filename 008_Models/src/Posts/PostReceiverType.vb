Namespace Posts
    ''' <summary>
    ''' Receiver of a post as stored with it: no receiver, or one employment.
    ''' </summary>
    Public Enum PostReceiverType
        Nobody = 0
        Employee = 1
    End Enum

    ''' <summary>
    ''' Kind of a smart post.
    ''' </summary>
    Public Enum SmartPostTyp
        Unknown = 0
    End Enum
End Namespace
