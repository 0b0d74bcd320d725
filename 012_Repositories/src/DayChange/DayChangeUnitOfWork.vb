' Bundles the day-change business and time repositories behind one object. Both are built in the
' constructor from the same context factory, and each still creates its own context per call. A
' null factory is rejected before either repository is created.
Imports Lorvator.DataModels.HumanResources
Imports Models.DayChange

Namespace DayChange
Public Class DayChangeUnitOfWork
    Implements IDayChangeUnitOfWork

    Private _business As DayChangeBusinessRepository
    Private _times As DayChangeTimesRepository

#Region "Properties"

    Public ReadOnly Property Business As IDayChangeBusinessRepository _
        Implements IDayChangeUnitOfWork.Business
        Get
            Return _business
        End Get
    End Property

    Public ReadOnly Property Times As IDayChangeTimeRepository _
       Implements IDayChangeUnitOfWork.Times
        Get
            Return _times
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(contextFactory As Func(Of Entities))

        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

        _business = New DayChangeBusinessRepository(contextFactory)
        _times = New DayChangeTimesRepository(contextFactory)
    End Sub

#End Region

End Class
End Namespace
