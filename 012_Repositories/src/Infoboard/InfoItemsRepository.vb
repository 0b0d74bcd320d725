Imports Lorvator.DataModels.HumanResources

Imports Models.Infoboard

Namespace Infoboard
    Public Class InfoItemsRepository
        Implements IInfoItemsRepository

#Region "Privat properties"

        ''' <summary>
        ''' The factory is invoked once per GetInfoItems call, and the resulting context is disposed
        ''' at the end of that call.
        ''' </summary>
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

        ''' <summary>
        ''' Runs two database reads on one context. The first loads the visible items for the day
        ''' and filters them by weekday. The second loads the frames of the remaining items and
        ''' attaches them to each item, sorted.
        ''' </summary>
        Public Function GetInfoItems(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), day As Date) As IEnumerable(Of InfoItem) Implements IInfoItemsRepository.GetInfoItems
            ' Null lists are rejected. Empty lists are allowed, but then Contains never matches,
            ' so the result is an empty list.
            If businesses Is Nothing Then Throw New ArgumentNullException(NameOf(businesses))
            If departments Is Nothing Then Throw New ArgumentNullException(NameOf(departments))

            ' The time of day is dropped. For a day at 15:30, dayStart is that midnight and dayEnd
            ' is the next midnight. An item is kept when its start is before dayEnd and it either
            ' has no end or ends on or after dayStart.
            Dim dayStart = day.Date
            Dim dayEnd = dayStart.AddDays(1)
            ' The first ToList ends the database query, so IsShownOn runs in memory on the
            ' projected items. An open-ended item gets DisplayEnd = Date.MinValue, so callers must
            ' read that value as "no end". IsHot is true for any nonzero Hot. GroupSortId is 0
            ' when the item has no group.
            Using context = _contextFactory.Invoke
                ' One entry per visibility row of the businesses and departments, shown on the day.
                Dim items = (From item In context.InfoItemsSet
                             Join visibility In context.InfoItemSichtbarkeitenSet On item.InfoItemUID Equals visibility.InfoItemUID
                             Group Join infoGroup In context.FST_InfoGruppenSet On item.InfoGruppeUID Equals infoGroup.InfoGruppeUID Into groups = Group
                             From infoGroup In groups.DefaultIfEmpty()
                             Where businesses.Contains(visibility.BetriebUID) AndAlso departments.Contains(visibility.AbteilungUID) AndAlso
                                   item.AnzeigeStart < dayEnd AndAlso (item.AnzeigeEnde Is Nothing OrElse item.AnzeigeEnde >= dayStart)
                             Select New InfoItem With {
                                 .InfoItemUID = item.InfoItemUID,
                                 .BusinessUID = visibility.BetriebUID,
                                 .DepartmentUID = visibility.AbteilungUID,
                                 .Day = item.Datum,
                                 .DisplayEnd = If(item.AnzeigeEnde, Date.MinValue),
                                 .DisplayStart = item.AnzeigeStart,
                                 .DisplayMondays = item.AnzeigeMontag,
                                 .DisplayTuesdays = item.AnzeigeDienstag,
                                 .DisplayWednesdays = item.AnzeigeMittwoch,
                                 .DisplayThursdays = item.AnzeigeDonnerstag,
                                 .DisplayFridays = item.AnzeigeFreitag,
                                 .DisplaySaturdays = item.AnzeigeSamstag,
                                 .DisplaySundays = item.AnzeigeSonntag,
                                 .Icon = item.Icon,
                                 .IsHot = item.Hot <> 0,
                                 .LayoutBackColor = item.LayoutBackColor,
                                 .LayoutBorderColor = item.LayoutBorderColor,
                                 .LayoutBorderSize = item.LayoutBorderSize,
                                 .LayoutForeColor = item.LayoutForeColor,
                                 .LayoutSize = item.LayoutGröße,
                                 .LinkContent = item.LinkInhalt,
                                 .LinkDirectory = item.LinkVerzeichnis,
                                 .LinkType = CType(item.LinkTyp, HumanResourcesEnums.EKachelLinkTyp),
                                 .SortId = item.SortId,
                                 .GroupUID = item.InfoGruppeUID,
                                 .GroupName = infoGroup.Bezeichnung,
                                 .GroupSortId = If(infoGroup Is Nothing, 0, infoGroup.SortId)}).
                             ToList().
                             Where(Function(x) IsShownOn(x, day.DayOfWeek)).
                             ToList()

                ' Ids are made distinct because one item can appear once per visibility row. All
                ' frames are then fetched in a single query instead of one query per item.
                Dim ids = items.Select(Function(x) x.InfoItemUID).Distinct().ToList()
                ' The frames are loaded into a list before building the lookup, so grouping by
                ' ItemUID happens in memory. Indexing a lookup with a missing key returns an empty
                ' sequence, so items without frames get an empty list rather than an error.
                Dim frames = context.InfoItemFramesSet.Where(Function(x) ids.Contains(x.InfoItemUID)).
                    Select(Function(x) New InfoItemFrame With {
                        .FrameUID = x.InfoItemFrameUID,
                        .ItemUID = x.InfoItemUID,
                        .AnimationMode = CType(x.AnimationMode, HumanResourcesEnums.EKachelAnimation),
                        .DefaultImage = x.Standardbild,
                        .DisplayDuration = x.AnzeigeDauer,
                        .FontSize = x.FontSize,
                        .IsBold = x.Bold,
                        .IsItalic = x.Italic,
                        .IsUnderlined = x.Underline,
                        .IsStrikedThrough = x.StrikeThrou,
                        .SortId = x.SortId,
                        .Subtitle = x.Untertitel,
                        .Title = x.Titel,
                        .Text1 = x.Text1,
                        .Text2 = x.Text2}).
                    ToList().ToLookup(Function(x) x.ItemUID)
                ' Copies of the same item, one per visibility row, each receive their own sorted
                ' frame list.
                For Each item In items
                    item.Frames = frames(item.InfoItemUID).OrderBy(Function(x) x.SortId).ToList()
                Next
                ' The list is returned in the order the query produced. No OrderBy is applied to
                ' the items here.
                Return items
            End Using
        End Function

        ''' <summary>
        ''' Whether the item's flag for the weekday is set.
        ''' </summary>
        Private Shared Function IsShownOn(item As InfoItem, weekday As DayOfWeek) As Boolean
            ' Case Else catches only Sunday, since every other DayOfWeek value has its own case.
            Select Case weekday
                Case DayOfWeek.Monday : Return item.DisplayMondays
                Case DayOfWeek.Tuesday : Return item.DisplayTuesdays
                Case DayOfWeek.Wednesday : Return item.DisplayWednesdays
                Case DayOfWeek.Thursday : Return item.DisplayThursdays
                Case DayOfWeek.Friday : Return item.DisplayFridays
                Case DayOfWeek.Saturday : Return item.DisplaySaturdays
                Case Else : Return item.DisplaySundays
            End Select
        End Function

#End Region

    End Class

End Namespace
