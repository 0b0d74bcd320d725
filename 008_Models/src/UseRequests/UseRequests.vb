' Data classes for internal requests to deploy an employment outside its own business area.
' EmploymentUseRequest joins a plan entry with the request post that offered it and with the
' acquisition state. RequestState, SendUseRequestData and UseRequestPost carry the post and its
' state. UseAcquisition records the acceptance, and its GetDayInterval is the only logic in the
' file.
Imports Models.Common

Namespace UseRequests

	''' <summary>
	''' Interne Anfrage als Grundlage für den Einsatz ausserhalb seines eigentlichen Geschäftsbereichs
	''' </summary>
	Public Class EmploymentUseRequest
		Public Property EmploymentId As Guid
		Public Property CreatorId As Guid
		Public Property PlanId As Guid
		Public Property PlanDay As Date
		''' <summary>
		''' Start and end are nullable full dates here. UseAcquisition instead keeps a day plus
		''' time-of-day offsets.
		''' </summary>
		Public Property PlanFrom As Date?
		Public Property PlanUntil As Date?
		Public Property PlanBusinessId As Guid
		Public Property PlanBusinessName As String
		Public Property PlanBusinessShortName As String
		Public Property PlanBusinessColor As Integer
		Public Property PlanDepartmentId As Guid
		Public Property PlanDepartmentName As String
		Public Property PlanDepartmentShortName As String
		Public Property PlanDepartmentColor As Integer
		Public Property PlanWorkplaceId As Guid
		Public Property PlanWorkplaceName As String
		Public Property PlanWorkplaceShortName As String
		Public Property PlanActivityId As Guid
		Public Property PlanActivityName As String
		Public Property PlanActivityShortName As String
		Public Property RequestPostId As Guid
		Public Property RequestPostRootId As Guid
		Public Property RequestPostTitel As String
		Public Property RequestPostText As String
		Public Property UseAcquisitionId As Guid
		Public Property UseAcquisitionState As HumanResourcesEnums.EinsatzübernahmeStatus
		Public Property OfferedAt As Date

	End Class

	''' <summary>
	''' Unlike EmploymentUseRequest, the root post and acquisition ids are nullable here, so a state
	''' can be held without them.
	''' </summary>
	Public Class RequestState
		Public Property PostId As Guid
		Public Property PostRootId As Guid?
		Public Property PlanId As Guid
		Public Property EmploymentId As Guid
		Public Property UseAcquisitionId As Guid?
		Public Property State As UseRequestState
	End Class


    Public Class UseAcquisition
        Public Property Id As Guid
        Public Property PlanId As Guid
        Public Property EmploymentId As Guid
        Public Property CreationDate As Date
        ''' <summary>
        ''' Day anchors the interval. From and Until are offsets from that day's midnight, not full
        ''' dates.
        ''' </summary>
        Public Property Day As Date?
        Public Property From As TimeSpan?
        Public Property Until As TimeSpan?
        ''' <summary>
        ''' Returns Nothing when Day is unset, so callers must check the result before use.
        ''' Otherwise each end starts at Day's own time and gains its offset if one is set. For
        ''' example, a midnight Day with From 08:00 and Until 16:30 gives 08:00 to 16:30 on that
        ''' day. A missing offset leaves that end unchanged. Both ends always stay on the same day,
        ''' so Until 06:00 with From 22:00 ends before it starts.
        ''' </summary>
        Public Function GetDayInterval() As DateSpan
            If Not Me.Day.HasValue Then Return Nothing
            Dim _from As Date = Me.Day.Value
            Dim _until As Date = Me.Day.Value
            If Me.From.HasValue Then _from = _from.Add(Me.From.Value)
            If Me.Until.HasValue Then _until = _until.Add(Me.Until.Value)
            Return New DateSpan(_from, _until)
        End Function
        Public Property State As HumanResourcesEnums.EinsatzübernahmeStatus
        Public Property Note As String
        Public Property Comment As String

    End Class

    Public Class SendUseRequestData
        Public Property PlanId As Guid
        Public Property EmploymentId As Guid
        Public Property CreatorId As Guid
        Public Property Titel As String
        Public Property Text As String
        Public Property SendAt As Date
        Public Property CreationProgId As HumanResourcesEnums.ProgrammIds
    End Class

	Public Class UseRequestPost

		Public Property Id As Guid
		Public Property CreatorId As Guid
		''' <summary>
		''' Raw image bytes, passed through unchanged.
		''' </summary>
		Public Property CreatorIcon As Byte()
		Public Property CreatedAt As Date
		Public Property ReceiverId As Guid
		Public Property Titel As String
		Public Property Text As String
		Public Property Kind As HumanResourcesEnums.EinsatzAngebotPostTypen

	End Class

End Namespace
