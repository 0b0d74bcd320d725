' AddLazyJobToStack pairs a Func(Of T) that produces a result with an Action(Of T) that consumes
' it.
Imports System

Namespace Services
    Public Interface ILazyLoadingService
        Sub AddLazyJobToStack(Of T)(job As Func(Of T), executer As Action(Of T))
    End Interface
End Namespace
