' Plain record pairing a template name with its path, with no behavior.
Namespace Common
Public Class RtfTemplatePath

    Property Name As String
    Property Path As String

End Class
End Namespace
