' Defines two data holders for feeds. CreateFeedPresets gathers optional identifiers, receivers,
' teams, title and text. Feed carries one feed's counts, read state, creator data and optional
' links to a meeting, customer, project, event, task or sprint. Feed derives LinkType from
' whichever link identifier is set, and CreatedAtDay from CreatedAt. CopyFrom lets an existing
' Feed take over part of another Feed's values in place.
Imports HumanResourcesEnums

Namespace Feeds
  ''' <summary>
  ''' Every property is nullable or a reference type, so a preset may leave any of them unset. Both
  ''' a single ReceiverUID and a ReceiverUIDs sequence can be given.
  ''' </summary>
  Public Class CreateFeedPresets

#Region "Properties"

    Public Property AnsweredFeedUID As Nullable(Of Guid)
    Public Property BusinessUID As Nullable(Of Guid)
    Public Property ContextUID As Nullable(Of Guid)
    Public Property CustomerProjectUID As Nullable(Of Guid)
    Public Property CustomerUID As Nullable(Of Guid)
    Public Property DepartmentUID As Nullable(Of Guid)
    Public Property EventUID As Nullable(Of Guid)
    Public Property FeedUID As Nullable(Of Guid)
    Public Property MeetingUID As Nullable(Of Guid)
    Public Property ReceiverUID As Nullable(Of Guid)
    Public Property ReceiverUIDs As IEnumerable(Of Guid)
    Public Property TaskUID As Nullable(Of Guid)
    Public Property SprintUID As Nullable(Of Guid)
    Public Property TeamUIDs As IEnumerable(Of Guid)
    Public Property Titel As String
    Public Property Text As String

#End Region

  End Class

  Public Class Feed

#Region "Properties"

    Public Property FeedUID As Guid
    Public Property AnsweredFeedUID As Nullable(Of Guid)
    Public Property RootUID As Nullable(Of Guid)
    Public Property Answers As Integer
    Public Property AnswersVisibility As FeedAntwortenSichtbarkeiten
    Public Property Color As Integer
    Public Property Deadline As Nullable(Of Date)
    Public Property Documents As Integer
    Public Property HasBeenRead As Boolean
    Public Property IsOnHold As Boolean
    Public Property IsReadNoteRequired As Boolean
    Public Property LastAnswer As Nullable(Of Date)
    Public Property Marker As TaskMarkierungen
    Public Property Notes As Integer
    Public Property ReceiversHaveRead As Integer
    Public Property Stickers As IList(Of FeedSticker)
    Public Property Text As String
    Public Property Title As String
    Public Property UnreadAnswers As Integer

    ''' <summary>
    ''' Only one link type is reported, even when several identifiers are set, because the checks
    ''' run in the order meeting, customer, customer project, event, task, sprint. For example, a
    ''' feed with both CustomerUID and TaskUID set yields Customer, and a feed with none of them set
    ''' yields None.
    ''' </summary>
    Public ReadOnly Property LinkType As LinkTypes
      Get
        Return If(Me.MeetingUID.HasValue, LinkTypes.Meeting,
                  If(Me.CustomerUID.HasValue, LinkTypes.Customer,
                  If(Me.CustomerProjectUID.HasValue, LinkTypes.CustomerProject,
                  If(Me.EventUID.HasValue, LinkTypes.Event,
                  If(Me.TaskUID.HasValue, LinkTypes.Task,
                  If(Me.SprintUID.HasValue, LinkTypes.Sprint,
                     LinkTypes.None))))))
      End Get
    End Property

#Region "Creator"

    Public Property CreatorUID As Guid
    Public Property CreatedAt As Date
    ''' <summary>
    ''' Drops the time of day from CreatedAt and keeps its Kind, so feeds from the same calendar day
    ''' compare equal. For example, 14:30 on a date becomes midnight of that date.
    ''' </summary>
    Public ReadOnly Property CreatedAtDay As Date
      Get
        Return CreatedAt.Date
      End Get
    End Property
    Public Property CreatorColor As Integer
    Public Property CreatorImage As Byte()
    Public Property CreatorName As String
    Public Property CreatorShortname As String

#End Region

#Region "Customer"

    Public Property CustomerName As String
    Public Property CustomerUID As Nullable(Of Guid)
    Public Property CustomerProjectUID As Nullable(Of Guid)
    Public Property CustomerProjectName As String

#End Region

#Region "Event"

    Public Property EventUID As Nullable(Of Guid)
    Public Property EventName As String

#End Region

#Region "Meeting"

    Public Property MeetingUID As Nullable(Of Guid)
    Public Property MeetingName As String

#End Region

#Region "Sprint"

    Public Property SprintUID As Nullable(Of Guid)
    Public Property SprintName As String

#End Region

#Region "Task"

    Public Property TaskUID As Nullable(Of Guid)
    Public Property TaskKind As TaskArten
    Public Property TaskName As String

#End Region

#End Region

#Region "CopyFrom"

    ''' <summary>
    ''' A null argument leaves this instance untouched. Only the listed properties are copied.
    ''' RootUID, Stickers, HasBeenRead, IsOnHold, IsReadNoteRequired, the Documents, Notes,
    ''' ReceiversHaveRead and UnreadAnswers counts, CreatorImage, and the customer, project, event,
    ''' meeting, sprint and task names keep their current values.
    ''' </summary>
    Public Sub CopyFrom(ByVal other As Feed)

      If (other IsNot Nothing) Then

        With other

          Me.AnsweredFeedUID = .AnsweredFeedUID
          Me.Answers = .Answers
          Me.AnswersVisibility = .AnswersVisibility
          Me.Color = .Color
          Me.CreatedAt = .CreatedAt
          Me.CreatorColor = .CreatorColor
          Me.CreatorName = .CreatorName
          Me.CreatorShortname = .CreatorShortname
          Me.CreatorUID = .CreatorUID
          Me.CustomerProjectUID = .CustomerProjectUID
          Me.CustomerUID = .CustomerUID
          Me.Deadline = .Deadline
          Me.EventUID = .EventUID
          Me.FeedUID = .FeedUID
          Me.SprintUID = .SprintUID
          Me.LastAnswer = .LastAnswer
          Me.Marker = .Marker
          Me.MeetingUID = .MeetingUID
          Me.TaskKind = .TaskKind
          Me.TaskUID = .TaskUID
          Me.Text = .Text
          Me.Title = .Title

        End With

      End If

    End Sub

#End Region

  End Class
End Namespace
