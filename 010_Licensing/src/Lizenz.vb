''' <summary>
''' Texts of the modules and limits of the running licence (Protection.w) for the splash.
''' </summary>
Public Module Lizenz
    Private Function GetEintrag(istModul As Boolean, index As Integer) As Lizenzeintrag
        If Protection.w Is Nothing Then Return Nothing
        Return If(istModul, Protection.w.Modul(index), Protection.w.Grenze(index))
    End Function

    ''' <summary>The description of module or limit number index, e.g. "Modul 3: Export".</summary>
    Public Function GetDescription(istModul As Boolean, index As Integer) As String
        Dim eintrag As Lizenzeintrag = GetEintrag(istModul, index)
        Dim text As String = If(eintrag Is Nothing OrElse String.IsNullOrEmpty(eintrag.Beschreibung), String.Empty, $": {eintrag.Beschreibung}")
        Return $"{If(istModul, "Modul", "Grenze")} {index}{text}"
    End Function

    ''' <summary>A module reads "aktiv" when its value is not 0, else "nicht aktiv"; a limit reads its value.</summary>
    Public Function GetValueDescription(istModul As Boolean, index As Integer) As String
        Dim eintrag As Lizenzeintrag = GetEintrag(istModul, index)
        If eintrag Is Nothing Then Return "-"
        If istModul Then Return If(eintrag.Wert <> 0, "aktiv", "nicht aktiv")
        Return eintrag.Wert.ToString
    End Function
End Module
