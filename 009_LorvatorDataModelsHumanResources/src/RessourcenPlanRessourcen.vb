''' <summary>
''' Links one resource to one resource plan with a count in Anzahl, as an assignment row keyed by
''' its own Guid.
''' </summary>
Public Class RessourcenPlanRessourcen

    Public Property ZuweisungUID As Guid

    Public Property RessourcenPlanUID As Guid

    Public Property RessourceUID As Guid

    Public Property Anzahl As Integer

    Public Overridable Property Ressourcen As Ressourcen

    Public Overridable Property RessourcenPläne As RessourcenPläne

End Class
