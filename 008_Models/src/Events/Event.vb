' Holds one event record as a serializable data contract. It carries identity and lineage keys,
' dates with separate time-of-day parts, an optional preparation window, budgets, participant
' limits, portal visibility, and pairs of related-record keys with their display names. The
' computed read-only properties have no DataMember, so they are recomputed from the serialized
' members rather than transmitted. GetEventBegin and GetEventEnd widen the event span by the
' preparation window. UpdateFrom overwrites most properties from another instance in place.
Imports HumanResourcesEnums.Events
Imports System.Runtime.Serialization


Namespace Events
<DataContract()>
Public Class [Event]
#Region "Properties"
    ''' <summary>
    ''' Identity of the event. UpdateFrom never overwrites it, nor BusinessId or IsTemplate, so an
    ''' instance keeps these three values when refreshed from another.
    ''' </summary>
    <DataMember()>
    Public Property EventUID As Guid
    <DataMember()>
    Public Property ParentUID As Guid?
    ''' <summary>
    ''' First Event in a lineage
    ''' </summary>
    <DataMember()>
    Public Property RootUID As Guid?

    <DataMember()>
    Public Property AmountChildren As Integer
    <DataMember()>
    Public Property BusinessId As Guid 'Der Bearbeiter (Mandant), dem diese Veranstaltung zugeordnet ist
    <DataMember()>
    Public Property Color As Integer

    <DataMember()>
    Public Property CostsBudget As Decimal

    <DataMember()>
    Public Property EventEnd As Date
    <DataMember()>
    Public Property EventEndTime As TimeSpan
    <DataMember()>
    Public Property EventStart As Date
    <DataMember()>
    Public Property EventStartTime As TimeSpan

    <DataMember()>
    Public Property HasMultipleDays As Boolean
    <DataMember()>
    Public Property HoursBudget As Decimal

    <DataMember()>
    Public Property Id As Integer
    <DataMember()>
    Public Property IdPrefix As String
    <DataMember()>
    Public Property IdSuffix As String
    ''' <summary>
    ''' Joins prefix, number and suffix with hyphens: prefix A, Id 12 and suffix B give A-12-B. A
    ''' Nothing prefix or suffix formats as empty, giving -12-B.
    ''' </summary>
    Public ReadOnly Property IdText As String
        Get
            Return String.Format("{0}-{1}-{2}", IdPrefix, Id, IdSuffix)
        End Get
    End Property
    <DataMember()>
    Public Property IsTemplate As Boolean
    <DataMember()>
    Public Property MaximumNumberOfPersons As Integer
    <DataMember()>
    Public Property MinimumNumberOfPersons As Integer
    <DataMember()>
    Public Property Name As String



    <DataMember()>
    Public Property Note As String
    ''' <summary>
    ''' Optional start of preparation before the event. When it is Nothing, GetEventBegin falls back
    ''' to StartTime, and PreparationEnd plays the same role for GetEventEnd.
    ''' </summary>
    <DataMember()>
    Public Property PreparationStart As Date?
    <DataMember()>
    Public Property PreparationEnd As Date?

    <DataMember()>
    Public Property Shortname As String
    <DataMember()>
    Public Property VisibleInPortal As Boolean
    <DataMember()>
    Public Property VisibleInPortalFrom As Date
    <DataMember()>
    Public Property Visibility As EventVisibilities
    <DataMember()>
    Public Property WishesUntil As Date

    <DataMember()>
    Public Property CategoryUID As Guid?
    <DataMember()>
    Public Property CategoryName As String


    <DataMember()>
    Public Property ContactUID As Guid?
    <DataMember()>
    Public Property ContactName As String


    <DataMember()>
    Public Property CustomerUID As Guid?
    <DataMember()>
    Public Property CustomerName As String

    <DataMember()>
    Public Property CustomerAddressUID As Guid?
    ''' <summary>
    ''' Name of a CustomerAddress
    ''' </summary>
    <DataMember()>
    Public Property CustomerAddressName As String

    <DataMember()>
    Public Property GroupUID As Guid?
    <DataMember()>
    Public Property GroupName As String


    <DataMember()>
    Public Property StateUID As Guid?
    <DataMember()>
    Public Property StateIcon As Byte()

#End Region


#Region "Methods"

    ''' <summary>
    ''' Adds the time-of-day span to the end date: a midnight EventEnd with an EventEndTime of 17:30
    ''' yields 17:30 that day. StartTime below is built the same way from EventStart.
    ''' </summary>
    Public ReadOnly Property EndTime As DateTime
        Get
            Return EventEnd.Add(EventEndTime)
        End Get
    End Property
    Public ReadOnly Property StartTime As DateTime
        Get
            Return EventStart.Add(EventStartTime)
        End Get
    End Property

    Public Function GetEventBegin() As DateTime
        ' Comparing against a Nothing PreparationStart yields Nothing, which If treats as false,
        ' so StartTime is returned. Otherwise the earlier of the two wins, and on a tie StartTime
        ' is returned.
        Return If(PreparationStart < StartTime, PreparationStart, StartTime)
    End Function
    Public Function GetEventEnd() As DateTime
        ' Mirrors GetEventBegin: returns the later of PreparationEnd and EndTime, and uses EndTime
        ' when PreparationEnd is Nothing or equal.
        Return If(PreparationEnd > EndTime, PreparationEnd, EndTime)
    End Function


    ''' <summary>
    ''' Copies values from other into this instance one property at a time, and a Nothing argument
    ''' leaves everything unchanged. A property added to the class is not picked up here unless a
    ''' line is added for it.
    ''' </summary>
    Public Sub UpdateFrom(other As [Event])
        If other Is Nothing Then
            Return
        End If
        Me.ParentUID = other.ParentUID
        Me.RootUID = other.RootUID
        Me.AmountChildren = other.AmountChildren

        Me.CategoryUID = other.CategoryUID
        Me.CategoryName = other.CategoryName
        Me.Color = other.Color

        Me.CostsBudget = other.CostsBudget

        Me.EventEnd = other.EventEnd
        Me.EventEndTime = other.EventEndTime
        Me.EventStart = other.EventStart
        Me.EventStartTime = other.EventStartTime

        Me.GroupUID = other.GroupUID
        Me.GroupName = other.GroupName
        Me.HasMultipleDays = other.HasMultipleDays
        Me.HoursBudget = other.HoursBudget

        Me.Id = other.Id
        Me.IdPrefix = other.IdPrefix
        Me.IdSuffix = other.IdSuffix

        Me.MaximumNumberOfPersons = other.MaximumNumberOfPersons
        Me.MinimumNumberOfPersons = other.MinimumNumberOfPersons
        Me.Name = other.Name

        Me.Note = other.Note
        Me.PreparationStart = other.PreparationStart
        Me.PreparationEnd = other.PreparationEnd

        Me.Shortname = other.Shortname
        ' Assigns the array reference, so afterwards both instances share one StateIcon array.
        Me.StateIcon = other.StateIcon
        Me.StateUID = other.StateUID

        Me.VisibleInPortal = other.VisibleInPortal
        Me.VisibleInPortalFrom = other.VisibleInPortalFrom
        Me.WishesUntil = other.WishesUntil

        Me.ContactUID = other.ContactUID
        Me.ContactName = other.ContactName

        Me.CustomerUID = other.CustomerUID
        Me.CustomerName = other.CustomerName

        Me.CustomerAddressName = other.CustomerAddressName
        Me.CustomerAddressUID = other.CustomerAddressUID

        Me.Visibility = other.Visibility
    End Sub
#End Region
End Class
End Namespace
