''' <summary>
''' Stores one question with its answer and status as plain properties. The answer-side Guid and
''' date are nullable, so an entry can carry Nothing there.
''' </summary>
Public Class FragenUndAntworten
#Region "Properties"
    Public Property FrageUID As Guid
    Public Property ErstellerUID As Guid
    Public Property LinkUID As Guid
    Public Property AntwortErfasserUID As Guid?
    Public Property StatusUID As Guid?
    Public Property LinkTyp As Integer
    Public Property ErstelltAm As Date
    Public Property AntwortAm As Date?
    Public Property Frage As String
    Public Property FrageNotiz As String
    Public Property Bemerkung As String
    Public Property Antwort As String
    Public Property AntwortKommentar As String
#End Region

#Region "Navigation Properties"
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    ''' <summary>
    ''' These two references have the same type, and nothing in this class ties either one to a
    ''' particular Guid field.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property Statuswerte As Statuswerte
#End Region

#Region "Constructors"
    Public Sub New()

    End Sub
#End Region
End Class
