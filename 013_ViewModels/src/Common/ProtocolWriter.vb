Imports HumanResourcesEnums
Imports Models.Common

Namespace Common
  ''' <summary>
  ''' The author of a protocol, as offered for choice in ProtocolsViewModel.Writers.
  ''' </summary>
  Public Class ProtocolWriter

    Public Property WriterUID As Guid?
    Public Property WriterTyp As ProtokollVerfasserTypen
    Public Property Name As String
    Public Property ShortName As String
    Public Property Icon As Byte()

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Employment writes as Bediensteter, Employee as Mitarbeiter, RegisterContact as Kontakt, any other as nA.
    ''' </summary>
    Public Sub New(participant As Models.MeetingManagement.Participant)
      WriterUID = participant.TypeItemUID
      Name = participant.TypeItemName
      ShortName = participant.TypeItemShortName
      Icon = participant.TypeItemFoto
      Select Case participant.Type
        Case Models.MeetingManagement.ParticipantType.Employment : WriterTyp = ProtokollVerfasserTypen.Bediensteter
        Case Models.MeetingManagement.ParticipantType.Employee : WriterTyp = ProtokollVerfasserTypen.Mitarbeiter
        Case Models.MeetingManagement.ParticipantType.RegisterContact : WriterTyp = ProtokollVerfasserTypen.Kontakt
        Case Else : WriterTyp = ProtokollVerfasserTypen.nA
      End Select
    End Sub

    ''' <summary>
    ''' Writes this writer into the protocol.
    ''' </summary>
    Public Sub SetProtocolWriterInfo(protocol As Protocol)
      protocol.WriterUID = WriterUID
      protocol.WriterType = WriterTyp
      protocol.WriterName = Name
      protocol.WriterShortname = ShortName
      protocol.WriterImage = Icon
    End Sub

  End Class
End Namespace
