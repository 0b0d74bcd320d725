' Builds the team filter that the repository applies when teams are fetched. A team passes when it
' belongs to no business (Guid.Empty) or to one of the given businesses. Deleted teams pass only
' when getDeleted is True.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Linq.Expressions

Imports Models.Organization
Imports Models.Repositories

Namespace Organization.Queries

  Public Class BusinessTeamsQuery
    Implements IQuery(Of Team)

    Dim _businesses As IEnumerable(Of Guid)
    Private _getDeleted As Boolean

    Public Sub New(businesses As IEnumerable(Of Guid), getDeleted As Boolean)

      ' A null business list becomes empty, so only teams with an empty BusinessUID then match;
      ' ToList copies the sequence once.
      _businesses = If(businesses, Enumerable.Empty(Of Guid)()).ToList
      _getDeleted = getDeleted

    End Sub

    Public Function AsExpression() As Expression(Of Func(Of Team, Boolean)) Implements IQuery(Of Team).AsExpression

      Return Function(x) (x.BusinessUID = Guid.Empty OrElse _businesses.Contains(x.BusinessUID)) AndAlso (_getDeleted OrElse x.IsDeleted = False)

    End Function

  End Class
End Namespace
