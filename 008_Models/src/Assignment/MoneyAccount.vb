' Carries an account's identifier, number, color, icon bytes and names as plain properties with no
' behavior.
Namespace Assignment
Public Class MoneyAccount
    Public Property AccountUID As Guid

    Public Property AccountNumber As Integer

    Public Property Color As Integer

    Public Property Icon As Byte()

    Public Property Name As String

    Public Property Shortname As String

End Class
End Namespace
