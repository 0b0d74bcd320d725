' Holds one record of Guid links, integer type codes, a note and two Date values, with no
' behaviour.
Imports System

Public Class Empfänger
    Public Property ZuweisungUID As System.Guid
    Public Property LinkType As Integer
    Public Property LinkUID As System.Guid
    Public Property EmpfängerTyp As Integer
    Public Property EmpfängerUID As System.Guid
    Public Property Notiz As String
    Public Property ErstelltAm As Date
    Public Property GeändertAm As Date

End Class
