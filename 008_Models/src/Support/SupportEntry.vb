' Holds one support task as a flat record of identifiers, texts and images for its editor,
' business, department, project, state, mark, creator and customer. The read-only properties
' derive customer flags and elapsed time from the stored values; a missing StartDate or EndDate is
' replaced by the current moment. CopyFrom transfers stored values from another entry field by
' field, and the derived properties then recompute from them.
Imports HumanResourcesEnums
Imports System.Text

Namespace Support
Public Class SupportEntry


    Property TaskUID As Guid
    Property ParentUID As Guid?
    Property Titel As String
    Property Text As String
    Property RTFText As String
    Property SortID As Integer
    Property TicketID As String
    Property StartDate As Date?
    Property EndDate As Date?
    Property SettlementDate As Date?

    Property RemindDate As Date?
    ''' <summary>
    ''' New instances start at Erinnerung until a caller or CopyFrom assigns another level.
    ''' </summary>
    Property NotificationLevel As NotificationLevel = NotificationLevel.Erinnerung


    Property EditorUID As Guid?
    Property EditorName As String
    Property EditorImage As Byte()
    Property EditorShort As String

    Property BusinessUID As Guid

    Property BusinessLong As String
    Property BusinessShort As String

    Property DepartmentUID As Guid
    Property DepartmentLong As String
    Property DepartmentShort As String


    Property ProjectUID As Guid
    Property ProjectLong As String
    Property ProjectShort As String

    Property StateUID As Guid?
    Property StateLong As String
    Property StateShort As String
    Property StateImage As Byte()
    Property StateInternal As AufgabenStatusInternals

    Property TaskTyp As TaskArten
    ''' <summary>
    ''' Defaults to the enum member named Nothing, not to a null reference.
    ''' </summary>
    Property Mark As TaskMarkierungen = TaskMarkierungen.Nothing
    Property MarkName As String
    Property MarkIcon As Byte()

    Property CreatorUID As Guid
    Property CreationDay As Date
    Property CreatorImage As Byte()
    Property CreatorName As String
    Property CreatorShortName As String

    Property CustomerUID As Guid?
    Property CustomerName As String

    Property CustomerContactPartnerUID As Guid?
    Property CustomerContactPartnerName As String
    Property CustomerContactPartnerPhone As String
    Property CustomerContactPartnerEmail As String
    Property PlannedStart As Date?
    Property PlannedEnd As Date?


    ReadOnly Property IsCustomerSet As Boolean
        Get
            ' Returns False for both null and Guid.Empty. When CustomerUID is null, the equality
            ' test yields a null Boolean, and the Is Nothing test then makes the OrElse true.
            Return Not ((CustomerUID = Guid.Empty) OrElse CustomerUID Is Nothing)
        End Get
    End Property

    ReadOnly Property IsCustomerPartnerSet As Boolean

        Get
            Return Not ((CustomerContactPartnerUID = Guid.Empty) OrElse CustomerContactPartnerUID Is Nothing)
        End Get
    End Property

    ReadOnly Property IsCustomerInfoSet As Boolean
        Get
            ' Uses a non-short-circuit And, so both checks always run; the result is True only
            ' when customer and contact partner both hold a real Guid.
            Return IsCustomerPartnerSet And IsCustomerSet
        End Get

    End Property

    Property CustomerNameNote As String
    Property CustomerContactNote As String

    ReadOnly Property Duration As String
        Get

            ' Each Date.Now call reads the clock on its own, so an entry with neither date gives a
            ' span of about zero. A running entry, with no EndDate, measures up to now.
            Dim dateDiff = (If(EndDate.HasValue(), EndDate.Value, Date.Now)).Subtract((If(StartDate.HasValue, StartDate.Value, Date.Now)))
            Dim values As New StringBuilder
            ' The day count is shown only when at least one full day has passed. For example, a
            ' StartDate at 08:05 and an EndDate two days later at 10:30 give "2 Tag(e) und 02:25";
            ' the same span without the two days gives "02:25".
            If dateDiff.Days > 0 Then

                values.Append(String.Format("{0} Tag(e) und ", dateDiff.Days))

            End If

            ' Hours and Minutes are TimeSpan components without the days, so they stay in 0–23 and
            ' 0–59. They are padded by hand to two digits.
            values.Append(String.Format("{0}{1}:", If(dateDiff.Hours < 10, "0", ""), dateDiff.Hours))
            values.Append(String.Format("{0}{1}", If(dateDiff.Minutes < 10, "0", ""), dateDiff.Minutes))

            Return values.ToString

        End Get
    End Property

    ReadOnly Property DurationTime As TimeSpan
        Get
            ' Computes the same span as Duration and returns it unformatted, so callers can total
            ' or compare the values.
            Return (If(EndDate.HasValue, EndDate.Value, Date.Now)).Subtract((If(StartDate.HasValue, StartDate.Value, Date.Now)))


        End Get
    End Property

    ReadOnly Property Minutes As Integer
        Get
            Dim dateDiff = (If(EndDate.HasValue, EndDate.Value, Date.Now)).Subtract((If(StartDate.HasValue, StartDate.Value, Date.Now)))
            ' Returns only the minutes component and not the total minutes: a span of 2 hours 25
            ' minutes gives 25.
            Return dateDiff.Minutes
        End Get
    End Property


    ReadOnly Property IsRunning As Boolean
        Get
            ' The result depends only on EndDate: True whenever EndDate has no value, even if
            ' StartDate is also empty.
            If EndDate.HasValue Then
                If EndDate.HasValue Then
                    Return False
                End If
            End If
            Return True
        End Get

    End Property

    Property SequelTasksCount As Integer


    Property CompletedSequelTasksCount As Integer


    ''' <summary>
    ''' Overwrites this instance's stored values with those of entry. Byte arrays are assigned by
    ''' reference, so both entries then share the same image arrays.
    ''' </summary>
    Public Sub CopyFrom(ByVal entry As SupportEntry)

        ' A null entry leaves this instance unchanged.
        If entry IsNot Nothing Then
            With entry

                ' SequelTasksCount and CompletedSequelTasksCount are not assigned below, so they
                ' keep this instance's values.
                Me.BusinessLong = .BusinessLong
                Me.BusinessShort = .BusinessShort
                Me.BusinessUID = .BusinessUID
                Me.CreationDay = .CreationDay

                Me.CreatorImage = .CreatorImage
                Me.CreatorName = .CreatorName
                Me.CreatorShortName = .CreatorShortName
                Me.CreatorUID = .CreatorUID
                Me.CustomerContactNote = .CustomerContactNote
                Me.CustomerContactPartnerName = .CustomerContactPartnerName
                Me.CustomerContactPartnerPhone = .CustomerContactPartnerPhone
                Me.CustomerContactPartnerEmail = .CustomerContactPartnerEmail

                Me.CustomerContactPartnerUID = .CustomerContactPartnerUID
                Me.CustomerName = .CustomerName
                Me.CustomerNameNote = .CustomerNameNote
                Me.CustomerUID = .CustomerUID

                Me.DepartmentLong = .DepartmentLong
                Me.DepartmentShort = .DepartmentShort
                Me.DepartmentUID = .DepartmentUID

                Me.EditorImage = .EditorImage
                Me.EditorName = .EditorName
                Me.EditorShort = .EditorShort
                Me.EditorUID = .EditorUID
                Me.EndDate = .EndDate


                Me.Mark = .Mark
                Me.MarkIcon = .MarkIcon
                Me.MarkName = .MarkName
                Me.NotificationLevel = .NotificationLevel
                Me.ParentUID = .ParentUID

                Me.ProjectLong = .ProjectLong
                Me.ProjectShort = .ProjectShort
                Me.ProjectUID = .ProjectUID

                Me.RemindDate = .RemindDate
                Me.RTFText = .RTFText

                Me.SettlementDate = .SettlementDate


                Me.SortID = .SortID
                Me.StartDate = .StartDate
                Me.StateImage = .StateImage
                Me.StateInternal = .StateInternal

                Me.StateLong = .StateLong
                Me.StateShort = .StateShort
                Me.StateUID = .StateUID


                Me.TaskTyp = .TaskTyp
                Me.TaskUID = .TaskUID
                Me.Text = .Text
                Me.TicketID = .TicketID
                Me.Titel = .Titel


                Me.PlannedEnd = .PlannedEnd
                Me.PlannedStart = .PlannedStart
            End With

        End If


    End Sub

End Class

End Namespace
