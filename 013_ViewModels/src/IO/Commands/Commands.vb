' Plain data holders: one pairs an attachment record with its binary data, the other carries the
' settings for a database connection.
Namespace IO.Commands

    Public Class NewAttachment
        Public Attachment As Lorvator.DataModels.HumanResources.Anhänge
        Public BinaryData As Lorvator.DataModels.HumanResources.BinäreObjekte
    End Class

    Public Class ConnectionInfo
        Public Server As String
        Public Database As String
        Public UseIntegratedSecurity As Boolean
        Public User As String
        Public Password As String
    End Class

End Namespace
