''' <summary>
''' Holds a person's name, address, contact and note text, an optional birth date and an integer
''' code as plain properties with no validation.
''' </summary>
Public Class Fremdteilnehmer
#Region "Properties"
    Public Property FremdteilnehmerUID As Guid
    Public Property Vorname As String
    Public Property Nachname As String
    Public Property Rufname As String
    Public Property Anrede As String
    Public Property Strasse As String
    Public Property PLZ As String
    Public Property Ort As String
    Public Property Email As String
    Public Property Telefon1 As String
    Public Property Telefon2 As String
    Public Property Funktion As String
    Public Property Quellinfo As String
    Public Property Notiz As String
    Public Property Geburtsdatum As Date?
    ''' <summary>
    ''' This is a non-nullable Integer, so an unset value reads 0 rather than Nothing, unlike
    ''' Geburtsdatum.
    ''' </summary>
    Public Property Geschlecht As Integer
#End Region

#Region "Constructors"
    Public Sub New()

    End Sub
#End Region
End Class
