Imports System.Runtime.CompilerServices

Namespace Global.Fenmerel
    ''' <summary>
    ''' Colour helpers.
    ''' </summary>
    Public Module Tools
        ''' <summary>
        ''' Black on light backgrounds, white on dark ones, judged by the perceived brightness
        ''' (0.299 R + 0.587 G + 0.114 B) against the middle, 128.
        ''' </summary>
        <Extension>
        Public Function GetIntensityBasedForeColor(backColor As Color) As Color
            Dim intensity As Double = backColor.R * 0.299 + backColor.G * 0.587 + backColor.B * 0.114
            Return If(intensity > 128, Color.Black, Color.White)
        End Function
    End Module
End Namespace
