' Reads wish types from FST_WunschbuchtypenSet as WishType objects, each carrying the UIDs of the
' businesses it is linked to. Every query starts from one shared projection. GetItem and GetItems
' filter it by UID or by a caller's query, while the business lookup narrows it to types matching
' the given businesses that are not marked deleted. Each call creates and disposes its own context
' after materializing results.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports LiteDB
Imports Models.Agents
Imports Models.Wishes
Imports Models.Employments
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports System.Linq.Expressions
Imports TableDependency.SqlClient
Imports TableDependency.SqlClient.Base.EventArgs
Imports Models.Repositories
Imports System.Runtime.CompilerServices
Imports Models.Feeds
Imports Models.Events
Imports Models.Users

Namespace Wishes

    Public Class WishtypesRepository
        Implements IGenericReadOnlyRepository(Of WishType, Guid),
         Models.Wishes.IWishtypesRepository

        Private _contextFactory As Func(Of Entities)

#Region "Constructor"

        Public Sub New(contextFactory As Func(Of Entities))

            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory

        End Sub

#End Region

#Region "Methods"

        Public Function GetItem(id As Guid) As [WishType] Implements IGenericReadOnlyRepository(Of [WishType], Guid).GetItem

            Using _context As Entities = _contextFactory.Invoke()

                Return GetWishtypes(_context).FirstOrDefault(Function(x) x.TypeUID = id)

            End Using

        End Function

        Public Function GetItems(query As IQuery(Of [WishType])) As IEnumerable(Of [WishType]) Implements IGenericReadOnlyRepository(Of [WishType], Guid).GetItems

            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

            Using _context As Entities = _contextFactory.Invoke()

                Return GetWishtypes(_context).Where(query.AsExpression()).ToList()

            End Using

        End Function

        Public Function GetWishtypes(businesses As IEnumerable(Of Guid)) As IList(Of WishType) Implements IWishtypesRepository.GetWishtypes

            ' Nothing or an empty sequence yields an empty array without touching the database;
            ' Count enumerates the sequence once for this check.
            If businesses Is Nothing OrElse businesses.Count = 0 Then Return New WishType() {}

            ' A type passes when its business list contains Guid.Empty or shares at least one UID
            ' with the request, and IsDeleted is False. For example, with request {A}, types {A,B}
            ' and {Guid.Empty} pass and {B} does not.
            Return GetWishtypes(Function(x) (x.Businesses.Contains(Guid.Empty) OrElse x.Businesses.Any(Function(id) businesses.Contains(id))) AndAlso Not x.IsDeleted)

        End Function

        Private Function GetWishtypes(query As Expression(Of Func(Of WishType, Boolean))) As List(Of WishType)

            Using _context As Entities = _contextFactory.Invoke()

                ' Only this overload calls SetAsReadOnly on the context before querying; GetItem
                ' and GetItems skip that call.
                _context.SetAsReadOnly()
                Return GetWishtypes(_context).Where(query).ToList()

            End Using

        End Function

        Private Function GetWishtypes(context As Entities) As IQueryable(Of WishType)

            ' The first Select pairs each entity with the BetriebUIDs of its FST_Betriebe so the
            ' second can build WishType from both. Wunschart is cast to WunschartEnum, and the
            ' result stays an IQueryable for further filtering.
            Return context.FST_WunschbuchtypenSet.Select(Function(type) New With {
                .type = type,
                .businesses = (From bus In type.FST_Betriebe Select bus.BetriebUID)
           }).Select(Function(x) New WishType With {
               .Businesses = x.businesses.ToList(),
               .Color = x.type.Farbe,
               .IsDeleted = x.type.Storno,
               .Name = x.type.Bezeichnung,
               .Shortname = x.type.Kürzel,
               .SortId = x.type.SortId,
               .Type = CType(x.type.Wunschart, WunschartEnum),
               .TypeUID = x.type.WunschbuchtypUID
           })

        End Function

#End Region

    End Class

End Namespace
