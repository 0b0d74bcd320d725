''' <summary>
''' Room group. Bemerkung is marked NOT NULL here, so a missing remark has to be stored as an
''' empty string rather than Nothing. RaumgruppeId is a separate integer key kept next to the
''' Guid.
''' </summary>
Public Class FST_Raumgruppen

#Region "automatisch generierte Felder"

#Region "Eigenschaften"

#Region "RaumgruppeUID"

    ''' <remarks>NOT NULL</remarks>
    Public Property RaumgruppeUID As System.Guid

#End Region

#Region "RaumgruppeId"

    ''' <summary>
    '''  identisch der RDienstverhältnis - um die Auswertung in der BI zu vereinfachen.  Wird beim Laden der Klinikdaten ab 3.0 importiert oder wenn die Daten selbst angelegt wurden, vom User selbst gepflegt.
    ''' </summary>
    ''' <remarks>NOT NULL</remarks>
    Public Property RaumgruppeId As Integer

#End Region

#Region "Bezeichnung"

    ''' <remarks>NOT NULL</remarks>
    Public Property Bezeichnung As String

#End Region

#Region "Kürzel"

    ''' <remarks>NOT NULL</remarks>
    Public Property Kürzel As String

#End Region

#Region "SortId"

    ''' <remarks>NOT NULL</remarks>
    Public Property SortId As Integer

#End Region

#Region "Farbe"

    ''' <remarks>NOT NULL</remarks>
    Public Property Farbe As Integer

#End Region

#Region "Bemerkung"

    ''' <remarks>NOT NULL</remarks>
    Public Property Bemerkung As String

#End Region

#Region "Storno"

    ''' <remarks>NOT NULL</remarks>
    Public Property Storno As Boolean

#End Region

#End Region

#Region "Beziehungen"

#Region "FST_Räume"

    ''' <summary>
    ''' Rooms in this group. The set starts empty and is filled by Entity Framework, so a new
    ''' group has no rooms until some are added.
    ''' </summary>
    Public Overridable Property FST_Räume As ICollection(Of DataModels.HumanResources.FST_Räume) = New HashSet(Of DataModels.HumanResources.FST_Räume)

#End Region

#End Region

#End Region

#Region "manuell ergänzte Funktionen"

#End Region

End Class
