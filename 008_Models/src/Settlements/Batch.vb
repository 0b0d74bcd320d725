Imports HumanResourcesEnums

Namespace Settlements
    ''' <summary>
    ''' Abrechnungslauf als Modell
    ''' </summary>
    Public Class Batch

        ''' <summary>
        ''' Jahr auf welches sich der Abrechnungslauf beziehen soll
        ''' </summary>
        ''' <returns></returns>
        Public Property ExportYear As Integer?

        ''' <summary>
        ''' Monat auf welches sich der Abrechnungslauf beziehen soll
        ''' </summary>
        ''' <returns></returns>
        Public Property ExportMonth As Integer?

        ''' <summary>
        ''' Der Name des Users der die Abrechnung angestossen hat
        ''' </summary>
        ''' <returns></returns>
        Public Property CreatorShortname As String

        ''' <summary>
        ''' Die ID des Users der die Abrechnung angestossen hat
        ''' </summary>
        ''' <returns></returns>
        Public Property CreatorId As Guid

        ''' <summary>
        ''' Die Kundennummer des Mandanten
        ''' </summary>
        ''' <returns></returns>
        Public Property CompanyClientNumber As String

        ''' <summary>
        ''' Die BeraternNummer des Mandanten
        ''' </summary>
        ''' <returns></returns>
        Public Property CompanyTaxConsultantNumber As String

        ''' <summary>
        ''' Name des Mandanten
        ''' </summary>
        ''' <returns></returns>
        Public Property CompanyName As String

        ''' <summary>
        ''' Die Id des Mandanten
        ''' </summary>
        ''' <returns></returns>
        Public Property CompanyId As Guid

        ''' <summary>
        ''' Status des Abrechnungslaufes
        ''' </summary>
        ''' <returns></returns>
        Public Property State As AbrechnungslaufStatuswerte

        ''' <summary>
        ''' Name des Abrechnungslaufes.
        ''' </summary>
        ''' <returns></returns>
        Public Property Name As String

        ''' <summary>
        ''' Typ des Abrechnungslaufes. 
        ''' </summary>
        ''' <returns></returns>
        Public Property TypeId As Guid?

        ''' <summary>
        ''' Ende des abgerechneten Zeitraumes.
        ''' </summary>
        ''' <returns></returns>
        Public Property IntervalEnd As DateTime

        ''' <summary>
        ''' Start des abgerechneten Zeitraumes.
        ''' </summary>
        ''' <returns></returns>
        Public Property IntervalStart As DateTime

        ''' <summary>
        ''' Zeitpunkt an dem der Abrechnungslauf erstellt worden ist
        ''' </summary>
        ''' <returns></returns>
        Public Property CreatedAt As DateTime

        ''' <summary>
        ''' Der Identifier
        ''' </summary>
        ''' <returns></returns>
        Public Property Id As Guid

        ''' <summary>
        ''' Beschreibung des Abrechnungslaufes.
        ''' </summary>
        ''' <returns></returns>
        Public Property Description As String


    End Class
End Namespace
