' Holds one Kostenstelle record: scalar columns keyed by KostenstelleUID, plus ten collection
' properties for the records linked to it. Each collection starts as an empty HashSet, so items
' can be added to a new instance without a Nothing check. The class has no methods, so keeping the
' UIDs and linked collections consistent is up to the code that fills it.
Imports Lorvator.Enums

Public Class FST_Kostenstellen

    Public Property KostenstelleUID As Guid
    Public Property KostenstelleId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    ''' <summary>
    ''' Nullable, so Nothing means there is no external number, which is different from a value of
    ''' zero.
    ''' </summary>
    Public Property KostenstellenummerExtern As Nullable(Of Integer)
    Public Property Storno As Boolean


    ''' <summary>
    ''' The Global prefix resolves these types from the root namespace, so they bind the same way
    ''' whatever namespace this class is compiled into.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ICollection(Of Global.Lorvator.DataModels.HumanResources.ADR_Beschäftigungen) = New HashSet(Of Global.Lorvator.DataModels.HumanResources.ADR_Beschäftigungen)
    Public Overridable Property FST_Arbeitsplätze As ICollection(Of Global.Lorvator.DataModels.HumanResources.FST_Arbeitsplätze) = New HashSet(Of Global.Lorvator.DataModels.HumanResources.FST_Arbeitsplätze)
    Public Overridable Property FST_BedienerZuordnungen As ICollection(Of Global.Lorvator.DataModels.HumanResources.FST_BedienerZuordnungen) = New HashSet(Of Global.Lorvator.DataModels.HumanResources.FST_BedienerZuordnungen)
    Public Overridable Property FST_Umsatzbestände As ICollection(Of Global.Lorvator.DataModels.HumanResources.FST_Umsatzbestände) = New HashSet(Of Global.Lorvator.DataModels.HumanResources.FST_Umsatzbestände)
    Public Overridable Property FST_Betriebe As ICollection(Of FST_Betriebe) = New HashSet(Of FST_Betriebe)
    Public Overridable Property ZeitraumUmsätzeMatching As ICollection(Of ZeitraumUmsätzeMatching) = New HashSet(Of ZeitraumUmsätzeMatching)
    Public Overridable Property CockpitElemente As ICollection(Of CockpitElemente) = New HashSet(Of CockpitElemente)
    Public Overridable Property Splittbuchungen As ICollection(Of Splittbuchungen) = New HashSet(Of Splittbuchungen)
    Public Overridable Property Buchungen As ICollection(Of Buchungen) = New HashSet(Of Buchungen)
    Public Overridable Property KassenbuchMatchings As ICollection(Of KassenbuchMatchings) = New HashSet(Of KassenbuchMatchings)

End Class
