' Holds one row keyed by the non-nullable integer idx. Every other property is either Nullable or
' a String, so an instance can carry a partly filled row. The remaining properties form three
' prefixed groups, p, s and n, and each group has its own von and bis Date values, a Std Double
' and a Notiz string. Each group closes with a geändert Date and a geändertvon integer. The p and
' n groups also hold a Pause Double, which the s group lacks, while the n group additionally
' carries nBuchungsdatum, nAPID, nEVID, nTÄID, nADR_ID, nGrdLohn, nKosten, the two type IDs and
' the generic slots nint1 to nint10, ndbl1 to ndbl10 and nstr1 to nstr5. All members are
' auto-properties, so nothing here derives Std from von and bis or checks that bis follows von,
' and keeping those values consistent is left to the code that sets them.
Partial Public Class Zeiten

    Public Property idx As Integer

    Public Property nBuchungsdatum As System.Nullable(Of Date)

    Public Property nAPID As System.Nullable(Of Integer)

    Public Property nEVID As System.Nullable(Of Integer)

    Public Property nTÄID As System.Nullable(Of Integer)

    Public Property nADR_ID As System.Nullable(Of Integer)

    Public Property pQFID As System.Nullable(Of Integer)

    Public Property pvon As System.Nullable(Of Date)

    Public Property pbis As System.Nullable(Of Date)

    Public Property pStd As System.Nullable(Of Double)

    Public Property pPause As System.Nullable(Of Double)

    Public Property pNotiz As String

    Public Property pgeändert As System.Nullable(Of Date)

    Public Property pgeändertvon As System.Nullable(Of Integer)

    Public Property svon As System.Nullable(Of Date)

    Public Property sbis As System.Nullable(Of Date)

    Public Property sStd As System.Nullable(Of Double)

    Public Property sNotiz As String

    Public Property sgeändert As System.Nullable(Of Date)

    Public Property sgeändertvon As System.Nullable(Of Integer)

    Public Property nvon As System.Nullable(Of Date)

    Public Property nbis As System.Nullable(Of Date)

    Public Property nStd As System.Nullable(Of Double)

    Public Property nPause As System.Nullable(Of Double)

    Public Property nGrdLohn As System.Nullable(Of Double)

    Public Property nKosten As System.Nullable(Of Double)

    Public Property nZeittypID As System.Nullable(Of Integer)

    Public Property nProjekttypID As System.Nullable(Of Integer)

    Public Property nNotiz As String

    Public Property nint1 As System.Nullable(Of Integer)

    Public Property nint2 As System.Nullable(Of Integer)

    Public Property nint3 As System.Nullable(Of Integer)

    Public Property nint4 As System.Nullable(Of Integer)

    Public Property nint5 As System.Nullable(Of Integer)

    Public Property nint6 As System.Nullable(Of Integer)

    Public Property nint7 As System.Nullable(Of Integer)

    Public Property nint8 As System.Nullable(Of Integer)

    Public Property nint9 As System.Nullable(Of Integer)

    Public Property nint10 As System.Nullable(Of Integer)

    Public Property ndbl1 As System.Nullable(Of Double)

    Public Property ndbl2 As System.Nullable(Of Double)

    Public Property ndbl3 As System.Nullable(Of Double)

    Public Property ndbl4 As System.Nullable(Of Double)

    Public Property ndbl5 As System.Nullable(Of Double)

    Public Property ndbl6 As System.Nullable(Of Double)

    Public Property ndbl7 As System.Nullable(Of Double)

    Public Property ndbl8 As System.Nullable(Of Double)

    Public Property ndbl9 As System.Nullable(Of Double)

    Public Property ndbl10 As System.Nullable(Of Double)

    Public Property nstr1 As String

    Public Property nstr2 As String

    Public Property nstr3 As String

    Public Property nstr4 As String

    Public Property nstr5 As String

    Public Property ngeändert As System.Nullable(Of Date)

    Public Property ngeändertvon As System.Nullable(Of Integer)

End Class
