' Picks a display color for a numeric value from up to seven thresholds, each paired with a color
' stored as an integer ARGB value and converted with Color.FromArgb.
Imports System.Drawing

Public Class FST_Zielschwellen

    ''' <summary>
    ''' Bands are half-open, with the lower bound included, and are tested from Schwelle07 upward,
    ''' so results follow the bands only when the values ascend from Schwelle07_Wert to
    ''' Schwelle01_Wert.
    ''' </summary>
    Public Function ErmittleSchwellenfarbe(ByVal wert As Double, ByVal standard As Color) As Color
        ' Zero, negative and near-zero values up to 0.0001 keep the caller's color whatever the
        ' thresholds are.
        If wert <= 0.0001 Then
            Return standard
        ElseIf wert < Schwelle07_Wert Then
            Return standard
        ElseIf wert >= Schwelle07_Wert AndAlso wert < Schwelle06_Wert Then
            Return Color.FromArgb(Schwelle07_Farbe)
        ElseIf wert >= Schwelle06_Wert AndAlso wert < Schwelle05_Wert Then
            Return Color.FromArgb(Schwelle06_Farbe)
        ElseIf wert >= Schwelle05_Wert AndAlso wert < Schwelle04_Wert Then
            Return Color.FromArgb(Schwelle05_Farbe)
        ElseIf wert >= Schwelle04_Wert AndAlso wert < Schwelle03_Wert Then
            Return Color.FromArgb(Schwelle04_Farbe)
        ElseIf wert >= Schwelle03_Wert AndAlso wert < Schwelle02_Wert Then
            Return Color.FromArgb(Schwelle03_Farbe)
        ElseIf wert < Schwelle01_Wert Then
            Return Color.FromArgb(Schwelle02_Farbe)
        Else
            Return Color.FromArgb(Schwelle01_Farbe)
        End If
    End Function

    Public Property ZielschwelleUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid
    Public Property Schwellentyp As Integer
    Public Property Schwelle01_Wert As Double
    Public Property Schwelle01_Farbe As Integer
    Public Property Schwelle02_Wert As Double
    Public Property Schwelle02_Farbe As Integer
    Public Property Schwelle03_Wert As Double
    Public Property Schwelle03_Farbe As Integer
    Public Property Schwelle04_Wert As Double
    Public Property Schwelle04_Farbe As Integer
    Public Property Schwelle05_Wert As Double
    Public Property Schwelle05_Farbe As Integer
    Public Property Schwelle06_Wert As Double
    Public Property Schwelle06_Farbe As Integer
    Public Property Schwelle07_Wert As Double
    Public Property Schwelle07_Farbe As Integer
    Public Property GültigAb As Date

    Public Overridable Property FST_Abteilungen As FST_Abteilungen

    Public Overridable Property FST_Betriebe As FST_Betriebe

End Class
