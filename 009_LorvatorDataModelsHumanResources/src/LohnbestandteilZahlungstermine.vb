' Holds one payment date of a payroll component as a Byte month, day option and day, plus its
' Lohnbestandteile reference.
Imports System

Public Class LohnbestandteilZahlungstermine
    Public Property TerminUID As System.Guid
    Public Property LohnbestandteilUID As System.Guid
    Public Property Monat As Byte
    Public Property Tagesoption As Byte
    Public Property Tag As Byte

    Public Overridable Property Lohnbestandteile As Lohnbestandteile

End Class
