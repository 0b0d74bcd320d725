' Holds one row of daily time-account figures for an employment: target, actual, absent and
' compensation values in hours and days, with differences and an amount.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class View_ZeitkontoTagesbewegungen
    Public Property Mitarbeiterkategorie As String
    Public Property MitarbeiterkategoriesortierId As Integer
    Public Property Datum As DateTime
    Public Property SollStunden As Double?
    Public Property IstStunden As Double?
    Public Property FehlStunden As Double?
    Public Property AusgleichStunden As Double?
    Public Property StundendenDiff As Double?
    Public Property SollTage As Double?
    ''' <summary>
    ''' Unlike the other day figures, IstTage is a non-nullable Integer and cannot be Nothing.
    ''' </summary>
    Public Property IstTage As Integer
    Public Property FehlTage As Double?
    Public Property AusgleichTage As Double?
    Public Property TageDiff As Double?
    Public Property BeschäftigungUID As Guid
    Public Property AusgleichBetrag As Double?
End Class
