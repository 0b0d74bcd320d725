' Reads login codes as read-only LoginCode items. Each public lookup opens a context from the
' injected factory and filters the projection built by GetLoginCodes. It then materializes the
' result before the context is disposed.
Imports Lorvator.DataModels.HumanResources

Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard

    ''' <summary>
    ''' Defines the data access object for <see cref="LoginCode"/> items.
    ''' </summary>
    Public Class LoginCodesRepository
        Implements IGenericReadOnlyRepository(Of LoginCode, Guid)

#Region "Private properties"

        Private _contextFactory As Func(Of Entities)

#End Region

#Region "Public methods"

        ''' <summary>
        ''' Throws ArgumentNullException for a missing factory, so GetItem and GetItems can invoke
        ''' it without a check.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory

        End Sub

        Public Function GetItem(id As Guid) As LoginCode Implements IGenericReadOnlyRepository(Of LoginCode, Guid).GetItem
            Using context = _contextFactory.Invoke
                ' Returns Nothing when the id matches no login code.
                Return (From x In GetLoginCodes(context)
                        Where x.LoginCodeUID = id).FirstOrDefault
            End Using
        End Function

        Public Function GetItems(query As IQuery(Of LoginCode)) As IEnumerable(Of LoginCode) Implements IGenericReadOnlyRepository(Of LoginCode, Guid).GetItems
            ' A null query throws before a context is created.
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

            Using context = _contextFactory.Invoke
                ' The filter is added to the projected query, and ToList runs it while the context
                ' is still open.
                Return GetLoginCodes(context).
                       Where(query.AsExpression()).
                       ToList()
            End Using
        End Function

#End Region

#Region "Private methods"

        ''' <summary>
        ''' CType converts Art and Gültigkeitsbereich to their enums without checking that the
        ''' stored number is a defined member, so an undefined value passes through as that raw
        ''' number.
        ''' </summary>
        Private Function GetLoginCodes(context As Entities) As IQueryable(Of LoginCode)
            Return From x In context.ADR_LoginCodesSet
                   Select New LoginCode With {
                       .Code = x.LoginCode,
                       .EmploymentUID = x.BeschäftigungUID,
                       .IsActive = x.Aktiv,
                       .LoginCodeUID = x.LoginCodeUID,
                       .Type = CType(x.Art, HumanResourcesEnums.LoginCodeArt),
                       .ValidArea = CType(x.Gültigkeitsbereich, HumanResourcesEnums.LoginCodeGültigkeitsbereiche)
                   }
        End Function

#End Region

    End Class

End Namespace
