Option Strict On

Namespace RechnungsManager
    ''' <summary>
    ''' Model für Tabelle Warning Types
    ''' </summary>
    Public Class WarningType

        Public Property FootText As String
        Public Property Id As Integer
        Public Property Title As String
        ''' <summary>
        ''' Text and Text2 are separate strings; either may be Nothing when unset.
        ''' </summary>
        Public Property Text2 As String
        Public Property Text As String

    End Class

End Namespace
