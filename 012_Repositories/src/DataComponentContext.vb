' Bundles an Entities context with an optional LiteDatabase so that both share one lifetime. The
' factory structure holds the delegates that create them, and each call to CreateContext opens a
' fresh pair.
Imports Models.DCS
Imports Lorvator.DataModels.HumanResources
Imports LiteDB

Public Class DataComponentContext : Implements IDisposable

    Public Property EntitiesContext As Entities

    Public Property LocalDb As LiteDatabase

    Public Sub New(context As Entities, localDb As LiteDatabase)
        EntitiesContext = context
        Me.LocalDb = localDb
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        EntitiesContext.Dispose()
        ' LocalDbFactory may be Nothing, which leaves LocalDb as Nothing, so only it needs the
        ' null check on disposal.
        If LocalDb IsNot Nothing Then LocalDb.Dispose()
    End Sub

End Class

Public Structure DataComponentContextFactory

    Public Property ContextFactory As Func(Of Entities)

    Public Property LocalDbFactory As Func(Of LiteDatabase)

    Public Sub New(contextFactory As Func(Of Entities),
                   localDbFactory As Func(Of LiteDatabase))
        Me.ContextFactory = contextFactory
        Me.LocalDbFactory = localDbFactory
    End Sub

    Public Function CreateContext() As DataComponentContext
        Return New DataComponentContext(
            ContextFactory.Invoke(),
            LocalDbFactory?.Invoke())
    End Function

End Structure
