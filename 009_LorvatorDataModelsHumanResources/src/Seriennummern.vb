' Holds a customer's serial number record and derives a program id from its serial text;
' ProgrammId returns that id as an Integer.
Imports HumanResourcesEnums

Public Class Seriennummern

#Region " Eigenschaften "
    Property SeriennummerUID As Guid

    Property KundeUID As Guid

    Property Seriennummer As String

    Property Zeit As Date

    Property Typ As Integer

    Property Version As Integer

    Property Netz As Integer

    Property Prüfen As Integer

    Property Notiz As String

#End Region
#Region " Properties "
    Public ReadOnly Property ProgrammId As Integer
        Get
            Return GetProgramId()
        End Get
    End Property

#End Region
#Region " Methoden "

    ''' <summary>
    ''' Copies all fields except SeriennummerUID, so this record keeps its own key; number is read
    ''' without a Nothing check.
    ''' </summary>
    Public Sub CopyFrom(number As Seriennummern)
        KundeUID = number.KundeUID
        Netz = number.Netz
        Notiz = number.Notiz
        Prüfen = number.Prüfen
        Seriennummer = number.Seriennummer
        Typ = number.Typ
        Version = number.Version
        Zeit = number.Zeit
    End Sub

    Public Function GetProgramId() As ProgrammIds
        ' Uses the text before the first hyphen: "12-ABC" gives 12, while no serial or a blank or
        ' non-numeric prefix gives -1.
        Dim value As String = Seriennummer?.Split("-"c).FirstOrDefault
        If Not String.IsNullOrWhiteSpace(value) AndAlso IsNumeric(value) Then
            Return CInt(value)
        Else
            Return -1
        End If
    End Function

#End Region
#Region " Navigationen "


    Overridable Property Kunden() As Kunden

#End Region

End Class
