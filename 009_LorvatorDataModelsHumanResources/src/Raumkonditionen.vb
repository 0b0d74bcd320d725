' Holds one pricing condition for a room: a Single standard price with an integer period code,
' minimum and maximum persons, a required GültigAb date and a navigation to Räume.
Partial Public Class Raumkonditionen

#Region " Properties "

    Public Property KonditionUID As Guid
    Public Property RaumUID As Guid
    Public Property Standardpreis As Single
    Public Property StandardpreisZeitraum As Integer
    Public Property PersonenMax As Integer
    Public Property PersonenMin As Integer
    Public Property GültigAb As Date

#End Region 'Properties

#Region " Navigations "

    Public Overridable Property Räume As Räume

#End Region 'Navigations

End Class
