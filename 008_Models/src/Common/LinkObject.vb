Imports ExtensionMethods
Imports HumanResourcesEnums

Namespace Common
Public Class LinkObject
    ''' <summary>
    ''' Typ des links.
    ''' </summary>
    Property LinkTyp() As ObjectLink

    ''' <summary>
    ''' Guid des Objekts, zudem der Link erstellt wird.
    ''' </summary>
    Property LinkUID() As Guid

    ''' <summary>
    ''' Name des Objektes, für den der Link erstellt werden soll.
    ''' </summary>
    Property LinkName() As String

    ''' <summary>
    ''' Gibt am Bedeutung.
    ''' </summary>
    Property Color As Integer

    ''' <summary>
    ''' Gibt eine weitere Information zu einem Kunden und bringt diesen in Korrelation zu einem Projekt (Status bspw.).
    ''' </summary>
    Property SubText As String

    ''' <summary>
    ''' Only Customer, CustomerProject, Event, Sprint and Task have a NotizenLinkTypen counterpart.
    ''' </summary>
    Public Function GetLinkTyp() As NotizenLinkTypen

        Select Case Me.LinkTyp
            Case ObjectLink.Customer
                Return NotizenLinkTypen.Customer
            Case ObjectLink.CustomerProject
                Return NotizenLinkTypen.CustomerProject
            Case ObjectLink.Event
                Return NotizenLinkTypen.Event
            Case ObjectLink.Sprint
                Return NotizenLinkTypen.Sprint
            Case ObjectLink.Task
                Return NotizenLinkTypen.Task
            Case Else
                ' Any other link type yields -1, which is no named member. Callers must check for
                ' it, because no exception is raised.
                Return CType(-1, NotizenLinkTypen)
        End Select

    End Function

End Class
End Namespace
