' Grouping keys with aliases: Typ equals Type (4), and Bucket, Buckets and Scrum all share 10.
Namespace TaskManagement

    Public Enum TaskGroupings
        CustomerProject
        Editor
        Sprint
        State
        Type
        Typ = Type
        Bucket = 10
        Buckets = Bucket
        Scrum = Bucket
        Goal = 20
        Chapter = 21
    End Enum

End Namespace
