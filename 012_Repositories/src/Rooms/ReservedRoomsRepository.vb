' Reads the rooms whose validity covers a requested period, optionally limited to given
' businesses, and returns them with their reservations in that period and the name and color of
' their business, category and group. The public GetReservedRooms opens one short-lived context
' from the injected factory and passes it down. The private overload loads the rooms first, then
' FillRoomReservations attaches reservations, then FillRoomInformation collects ids and hands them
' to the business, category and group fillers. Each step after the room query changes the same
' in-memory ReservedRoom objects, and each lookup is a single query joined back to the rooms
' through a dictionary.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.Rooms
Imports Repositories.Utilities.Attributes

Namespace Rooms

    <RepositoryComponent>
    Public Class ReservedRoomsRepository
        Implements IReservedRoomsRepository

#Region "Fields"

        ''' <summary>
        ''' Called once per public request, so each call gets its own context and no context is kept
        ''' between calls.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

#End Region ' Fields

#Region "Constructors"

        Public Sub New(contextFactory As Func(Of Entities))

            ' Rejecting a missing factory here makes the failure show at construction instead of
            ' at the first query.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory

        End Sub ' New

#End Region ' Constructors

#Region "Methods"

        Public Function GetReservedRooms(from As Date,
                                         until As Date,
                                         Optional businessIds As IEnumerable(Of Guid) = Nothing) _
            As IList(Of ReservedRoom) _
            Implements IReservedRoomsRepository.GetReservedRooms

            ' The room list and lookup dictionaries are all materialized inside this block, so the
            ' results stay usable after the context is disposed.
            Using context = _contextFactory.Invoke.SetAsReadOnly
                context.Database.Connection.Open() ' because of default command timeout of 30 seconds is to short
                Return GetReservedRooms(context, from, until, businessIds)
            End Using

        End Function ' GetReservedRooms

        Private Function GetReservedRooms(context As Entities,
                                          from As Date,
                                          until As Date,
                                          Optional businessIds As IEnumerable(Of Guid) = Nothing) _
            As IList(Of ReservedRoom)

            ' filter on business
            Dim useBusiness As Boolean = businessIds IsNot Nothing
            ' Nothing means no business filter, but an empty collection means no room matches,
            ' because Contains is then false for every room.
            Dim bids = If(businessIds, New Guid() {})
            ' A room is kept only if its validity spans the whole requested range; a room valid
            ' until day 20 is dropped for a range ending on day 25, while open-ended bounds always
            ' pass.
            Dim rooms = (From room In context.RäumeSet
                         Where (room.GültigAb Is Nothing OrElse room.GültigAb <= from) AndAlso
                               (room.GültigBis Is Nothing OrElse room.GültigBis.Value >= until) AndAlso
                               (Not useBusiness OrElse bids.Contains(room.BetriebUID))
                         Select New ReservedRoom() With {
                             .Id = room.RaumUID,
                             .Name = room.Bezeichnung,
                             .Color = room.Farbe,
                             .BusinessId = room.BetriebUID,
                             .CategoryId = room.KategorieUID,
                             .GroupId = room.GruppeUID}) _
                        .ToList()

            ' Both fill steps read ids from the already loaded rooms, so the room query must run
            ' first.
            FillRoomReservations(context,
                                 rooms,
                                 from,
                                 until)

            FillRoomInformation(context,
                                rooms)

            Return rooms

        End Function ' GetReservedRooms

        Private Sub FillRoomReservations(context As Entities,
                                         rooms As IEnumerable(Of ReservedRoom),
                                         from As Date,
                                         until As Date)

            ' Deferred projection over the loaded list; the query below turns it into a list of
            ' ids for the database to match.
            Dim roomIds = rooms.Select(Function(s) s.Id)
            Dim fromDate = from.Date
            Dim untilDate = until.Date

            ' Both ends are compared by day only and a reservation must lie fully inside the
            ' range. With a range of days 10 to 20, one starting late on day 9 is dropped, while
            ' one ending late on day 20 is kept.
            Dim roomReservations = (From reservation In context.RaumreservierungenSet
                                    Where roomIds.Contains(reservation.RaumUID) AndAlso
                                          DbFunctions.TruncateTime(reservation.Beginn) >= fromDate AndAlso
                                          DbFunctions.TruncateTime(reservation.Ende) <= untilDate
                                    Select reservation.ReservierungUID,
                                           reservation.RaumUID,
                                           reservation.Beginn,
                                           reservation.Ende
                                    Group By RaumUID Into Group) _
                                .ToDictionary(Function(k) k.RaumUID, Function(v) v)

            ' Rooms with no reservation in the range are not in the dictionary and keep whatever
            ' Reservations value they already had.
            For Each room In rooms
                If roomReservations.ContainsKey(room.Id) Then
                    ' This Select is lazy over the grouped rows already in memory, so each
                    ' enumeration of Reservations builds new Reservation objects.
                    room.Reservations = (From reservation In roomReservations(room.Id).Group
                                         Select New ReservedRoom.Reservation() With {
                                             .Id = reservation.ReservierungUID,
                                             .Start = reservation.Beginn,
                                             .[End] = reservation.Ende})
                End If
            Next

        End Sub ' FillRoomReservations

        Private Sub FillRoomInformation(context As Entities,
                                        reservedRooms As IEnumerable(Of ReservedRoom))

            ' fill business, category and group information
            Dim businessIds As New HashSet(Of Guid)
            Dim categoryIds As New HashSet(Of Guid)
            Dim groupIds As New HashSet(Of Guid)
            ' Only rooms that actually have a category or group are collected, which lets the
            ' category and group fillers read .Value without a null check.
            Dim roomsWithCategory As New HashSet(Of ReservedRoom)
            Dim roomsWithGroup As New HashSet(Of ReservedRoom)
            For Each room In reservedRooms
                businessIds.Add(room.BusinessId)
                If room.CategoryId.HasValue Then
                    categoryIds.Add(room.CategoryId.Value)
                    roomsWithCategory.Add(room)
                End If
                If room.GroupId.HasValue Then
                    groupIds.Add(room.GroupId.Value)
                    roomsWithGroup.Add(room)
                End If
            Next

            ' Every room has a business id, so all rooms go to the business fill.
            FillBusinessInformation(context,
                                    businessIds.Distinct,
                                    reservedRooms)

            FillCategoryInformation(context,
                                    categoryIds.Distinct,
                                    roomsWithCategory)

            FillGroupInformation(context,
                                 groupIds.Distinct,
                                 roomsWithGroup)

        End Sub ' FillRoomInformation

        Private Sub FillBusinessInformation(context As Entities,
                                            businessIds As IEnumerable(Of Guid),
                                            rooms As IEnumerable(Of ReservedRoom))

            Dim businesses = (From business In context.FST_BetriebeSet
                              Where businessIds.Contains(business.BetriebUID)
                              Select business.BetriebUID,
                                     business.Bezeichnung,
                                     business.Farbe,
                                     business.SortId) _
                            .ToDictionary(Function(k) k.BetriebUID, Function(v) v)

            For Each room In rooms
                ' The indexer throws if a room points to a business row that the query did not
                ' return, so every room's business must exist.
                Dim businessInfo = businesses(room.BusinessId)
                room.BusinessName = businessInfo.Bezeichnung
                room.BusinessColor = businessInfo.Farbe
                room.BusinessSortId = businessInfo.SortId
            Next

        End Sub ' FillBusinessInformation

        Private Sub FillCategoryInformation(context As Entities,
                                            categoryIds As IEnumerable(Of Guid),
                                            rooms As IEnumerable(Of ReservedRoom))

            Dim categories = (From category In context.KategorienSet
                              Where categoryIds.Contains(category.KategorieUID)
                              Select category.KategorieUID,
                                     category.Bezeichnung,
                                     category.Farbe) _
                            .ToDictionary(Function(k) k.KategorieUID, Function(v) v)

            For Each room In rooms
                ' Same rule as for businesses: a missing category row makes this lookup throw.
                Dim categoryInfo = categories(room.CategoryId.Value)
                room.CategoryName = categoryInfo.Bezeichnung
                room.CategoryColor = categoryInfo.Farbe
            Next

        End Sub ' FillCategoryInformation

        Private Sub FillGroupInformation(context As Entities,
                                         groupIds As IEnumerable(Of Guid),
                                         rooms As IEnumerable(Of ReservedRoom))

            Dim groups = (From group In context.GruppenSet
                          Where groupIds.Contains(group.GruppeUID)
                          Select group.GruppeUID,
                                 group.Bezeichnung,
                                 group.Farbe) _
                        .ToDictionary(Function(k) k.GruppeUID, Function(v) v)

            For Each room In rooms
                ' A missing group row makes this lookup throw as well.
                Dim groupInfo = groups(room.GroupId.Value)
                room.GroupName = groupInfo.Bezeichnung
                room.GroupColor = groupInfo.Farbe
            Next

        End Sub ' FillGroupInformation

#End Region ' Methods

    End Class ' ReservedRoomsRepository

End Namespace ' Repositories.Rooms
