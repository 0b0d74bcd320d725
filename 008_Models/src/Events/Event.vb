Imports HumanResourcesEnums.Events
Imports System.Runtime.Serialization


Namespace Events
''' <summary>
''' DataContractSerializer writes only members marked DataMember, so a property needs that attribute
''' to be serialized.
''' </summary>
<DataContract()>
Public Class [Event]
#Region "Properties"
    Public Property EventUID As Guid
    Public Property ParentUID As Guid?
    ''' <summary>
    ''' First Event in a lineage
    ''' </summary>
    Public Property RootUID As Guid?

    Public Property AmountChildren As Integer
    Public Property BusinessId As Guid 'Der Bearbeiter (Mandant), dem diese Veranstaltung zugeordnet ist
    Public Property Color As Integer

    Public Property CostsBudget As Decimal

    Public Property EventEnd As Date
    Public Property EventEndTime As TimeSpan
    Public Property EventStart As Date
    Public Property EventStartTime As TimeSpan

    ''' <summary>
    ''' Stored separately; nothing here derives it from EventStart and EventEnd.
    ''' </summary>
    Public Property HasMultipleDays As Boolean
    Public Property HoursBudget As Decimal

    Public Property Id As Integer
    Public Property IdPrefix As String
    Public Property IdSuffix As String
    ''' <summary>
    ''' A Nothing prefix or suffix formats as empty, e.g. Nothing, 42, "B" gives "-42-B".
    ''' </summary>
    Public ReadOnly Property IdText As String
        Get
            Return String.Format("{0}-{1}-{2}", IdPrefix, Id, IdSuffix)
        End Get
    End Property
    Public Property IsTemplate As Boolean
    Public Property MaximumNumberOfPersons As Integer
    Public Property MinimumNumberOfPersons As Integer
    Public Property Name As String



    Public Property Note As String
    Public Property PreparationStart As Date?
    Public Property PreparationEnd As Date?

    Public Property Shortname As String
    Public Property VisibleInPortal As Boolean
    Public Property VisibleInPortalFrom As Date
    Public Property Visibility As EventVisibilities
    Public Property WishesUntil As Date

    Public Property CategoryUID As Guid?
    Public Property CategoryName As String


    Public Property ContactUID As Guid?
    Public Property ContactName As String


    Public Property CustomerUID As Guid?
    Public Property CustomerName As String

    Public Property CustomerAddressUID As Guid?
    ''' <summary>
    ''' Name of a CustomerAddress
    ''' </summary>
    Public Property CustomerAddressName As String

    Public Property GroupUID As Guid?
    Public Property GroupName As String


    Public Property StateUID As Guid?
    Public Property StateIcon As Byte()

#End Region


#Region "Methods"

    ''' <summary>
    ''' Adds EventEndTime to any time part already in EventEnd; a TimeSpan of 25 hours lands on the
    ''' next day.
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

    ''' <summary>
    ''' Earlier of PreparationStart and StartTime. Without PreparationStart the comparison is
    ''' Nothing, which If treats as False, so StartTime is returned.
    ''' </summary>
    Public Function GetEventBegin() As DateTime
        Return If(PreparationStart < StartTime, PreparationStart, StartTime)
    End Function
    ''' <summary>
    ''' Later of PreparationEnd and EndTime; without PreparationEnd, EndTime.
    ''' </summary>
    Public Function GetEventEnd() As DateTime
        Return If(PreparationEnd > EndTime, PreparationEnd, EndTime)
    End Function


    ''' <summary>
    ''' Copies every settable property except EventUID, BusinessId and IsTemplate, so those keep
    ''' this instance's values. StateIcon is the same array afterwards, not duplicated. A Nothing
    ''' argument leaves this instance unchanged.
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
