' Names which mail property changed. Unknown is the zero default.
Namespace Mails
    Public Enum ChangableMailProperty
        Unknown
        IsRead
        AdditionalData
    End Enum
End Namespace
