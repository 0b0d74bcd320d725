' Wraps a mail as a list item: each Create overload builds a new ListMail, copies fields from a
' Mail or MailBase into it, then records whether the mail is stored. The item also exposes the
' date-grouping members, so list code can group mails by date without another type.
Imports Models.Grouping
Imports Models.Mails

Namespace Mails.List

  Public Class ListMail
    Inherits Mail
    Implements IDateGroupable

#Region "Factories"

    Public Shared Function Create(base As Mail, isStored As Boolean) As ListMail
      Dim result As ListMail = New ListMail()
      result.CopyFrom(base, Nothing)
      result.FillParameters(isStored)
      Return result
    End Function

    Public Shared Function Create(base As MailBase, isStored As Boolean) As ListMail
      Dim result As ListMail = New ListMail()
      result.CopyFrom(base, Nothing)
      result.FillParameters(isStored)
      Return result
    End Function

    ''' <summary>
    ''' The base fields are copied into the passed-in stored object itself, changing it before it is
    ''' copied into the result. If stored is Nothing, base is ignored and only IsStored is set on
    ''' the result.
    ''' </summary>
    Public Shared Function Create(stored As Mail, base As MailBase, isStored As Boolean) As ListMail
      Dim result As ListMail = New ListMail()

      If Not base Is Nothing AndAlso Not stored Is Nothing Then
        stored.CopyFrom(base, Nothing)
      End If
      If Not stored Is Nothing Then
        result.CopyFrom(stored, Nothing)
      End If

      result.FillParameters(isStored)
      Return result
    End Function

#End Region

    Private Sub FillParameters(isStored As Boolean)
      Me.IsStored = isStored
    End Sub

    Public Property IsStored As Boolean

    Public ReadOnly Property Groupable_Date As Date Implements IDateGroupable.Groupable_Date
      Get
        ' A Date equal to Nothing, its default value, falls back to CreatedAt.
        Return If(Me.Date = Nothing, Me.CreatedAt, Me.Date)
      End Get
    End Property

    ''' <summary>
    ''' Nothing in this class sets these grouping members; whoever builds the grouping must assign
    ''' them.
    ''' </summary>
    Public Property Groupable_Type As DateGroupingTypes Implements IDateGroupable.Groupable_Type
    Public Property Groupable_Id As Guid? Implements IDateGroupable.Groupable_Id
    Public Property Groupable_ParentId As Guid? Implements IDateGroupable.Groupable_ParentId
    Public Property Groupable_Name As String Implements IDateGroupable.Groupable_Name
    Public Property Groupable_Sort As Integer Implements IDateGroupable.Groupable_Sort
    Public Property Groupable_Color As Integer Implements IDateGroupable.Groupable_Color
    Public Property Groupable_Icon As Byte() Implements IDateGroupable.Groupable_Icon

  End Class

End Namespace
