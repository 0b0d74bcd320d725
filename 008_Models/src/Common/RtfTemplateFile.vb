' Plain record holding an RTF template file's name, path and timestamps.
Namespace Common
Public Class RtfTemplateFile

    Property CreatedAt As DateTime
    Property LastChangedAt As DateTime
    Property Name As String
    Property Path As String

End Class
End Namespace
