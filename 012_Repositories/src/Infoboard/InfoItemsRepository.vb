Imports Lorvator.DataModels.HumanResources

Imports Models.Infoboard

Namespace Infoboard
    Public Class InfoItemsRepository
        Implements IInfoItemsRepository

#Region "Privat properties"

        Private _contextFactory As Func(Of Entities)

#End Region

#Region "Public methods"

        ''' <summary>
        ''' Only stores the factory. A null factory is rejected here rather than on first use.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory

        End Sub

#End Region

    End Class

End Namespace
