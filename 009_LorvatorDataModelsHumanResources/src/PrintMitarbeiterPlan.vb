' Holds one flat row keyed by SessionUID and RowUID, with a BeschäftigungUID and seven numbered
' groups of fourteen values each, suffixed 00 through 06. Every member is an auto-property with no
' logic, so nothing is validated, computed or kept consistent here. Whatever fills an instance
' decides which groups are used. The Overridable reference properties at the end sit beside the
' plain key values, and no code ties the two together.
Imports System

''' <summary>
''' The layout is fixed rather than a collection, so an eighth group would need another full set of
''' fourteen suffixed properties.
''' </summary>
Public Class PrintMitarbeiterPlan
    ''' <summary>
    ''' SessionUID and RowUID are plain Guid, not nullable, so they are never Nothing; an unassigned
    ''' instance carries the Guid default for both.
    ''' </summary>
    Public Property SessionUID As Guid

    Public Property RowUID As Guid

    ''' <summary>
    ''' BeschäftigungUID is independent of the ADR_Beschäftigungen reference below; assigning one
    ''' does not change the other.
    ''' </summary>
    Public Property [BeschäftigungUID] As Guid

    Public Property [Kostenstellenfarbe] As Nullable(Of Integer)

    ''' <summary>
    ''' Group 00 starts here. Von00 and Bis00 are nullable, so an unused group is one left as
    ''' Nothing, and no check requires Bis00 to fall after Von00.
    ''' </summary>
    Public Property [Von00] As Nullable(Of DateTime)

    Public Property [Bis00] As Nullable(Of DateTime)

    Public Property [Einsatzfarbe00] As Nullable(Of Integer)

    Public Property [Wunschbuchfarbe00] As Nullable(Of Integer)

    ''' <summary>
    ''' String members need no Nullable wrapper because String is already a reference type that may
    ''' be Nothing.
    ''' </summary>
    Public Property [WunschbuchKürzel00] As String

    Public Property [WunschbuchBezeichnung00] As String

    ''' <summary>
    ''' FehlzeitUID00 stores only the key value and is not kept in step with any ADR_Fehlzeiten
    ''' reference property.
    ''' </summary>
    Public Property [FehlzeitUID00] As Nullable(Of Guid)

    Public Property [FehlzeitKürzel00] As String

    Public Property [FehlzeitBezeichnung00] As String

    Public Property [FehlzeitFarbe00] As Nullable(Of Integer)

    Public Property [Infoitem00] As String

    ''' <summary>
    ''' Stunden00 and Pause00 are stored exactly as assigned; nothing here derives them from Von00
    ''' and Bis00, so code that changes the times must update these too.
    ''' </summary>
    Public Property [Stunden00] As Nullable(Of Double)

    Public Property [Pause00] As Nullable(Of Double)

    ''' <summary>
    ''' Infoitem00 and Notiz00 are free strings with no length or format limit in this class.
    ''' </summary>
    Public Property [Notiz00] As String

    ''' <summary>
    ''' Group 01 repeats group 00's fourteen members in the same order and types. Each later group
    ''' through 06 does the same, so a change to one group's shape should be mirrored in all seven.
    ''' </summary>
    Public Property [Von01] As Nullable(Of DateTime)

    Public Property [Bis01] As Nullable(Of DateTime)

    Public Property [Einsatzfarbe01] As Nullable(Of Integer)

    Public Property [Wunschbuchfarbe01] As Nullable(Of Integer)

    Public Property [WunschbuchKürzel01] As String

    Public Property [WunschbuchBezeichnung01] As String

    Public Property [FehlzeitUID01] As Nullable(Of Guid)

    Public Property [FehlzeitKürzel01] As String

    Public Property [FehlzeitBezeichnung01] As String

    Public Property [FehlzeitFarbe01] As Nullable(Of Integer)

    Public Property [Infoitem01] As String

    Public Property [Stunden01] As Nullable(Of Double)

    Public Property [Pause01] As Nullable(Of Double)

    Public Property [Notiz01] As String

    Public Property [Von02] As Nullable(Of DateTime)

    Public Property [Bis02] As Nullable(Of DateTime)

    Public Property [Einsatzfarbe02] As Nullable(Of Integer)

    Public Property [Wunschbuchfarbe02] As Nullable(Of Integer)

    Public Property [WunschbuchKürzel02] As String

    Public Property [WunschbuchBezeichnung02] As String

    Public Property [FehlzeitUID02] As Nullable(Of Guid)

    Public Property [FehlzeitKürzel02] As String

    Public Property [FehlzeitBezeichnung02] As String

    Public Property [FehlzeitFarbe02] As Nullable(Of Integer)

    Public Property [Infoitem02] As String

    Public Property [Stunden02] As Nullable(Of Double)

    Public Property [Pause02] As Nullable(Of Double)

    Public Property [Notiz02] As String

    Public Property [Von03] As Nullable(Of DateTime)

    Public Property [Bis03] As Nullable(Of DateTime)

    Public Property [Einsatzfarbe03] As Nullable(Of Integer)

    Public Property [Wunschbuchfarbe03] As Nullable(Of Integer)

    Public Property [WunschbuchKürzel03] As String

    Public Property [WunschbuchBezeichnung03] As String

    Public Property [FehlzeitUID03] As Nullable(Of Guid)

    Public Property [FehlzeitKürzel03] As String

    Public Property [FehlzeitBezeichnung03] As String

    Public Property [FehlzeitFarbe03] As Nullable(Of Integer)

    Public Property [Infoitem03] As String

    Public Property [Stunden03] As Nullable(Of Double)

    Public Property [Pause03] As Nullable(Of Double)

    Public Property [Notiz03] As String

    Public Property [Von04] As Nullable(Of DateTime)

    Public Property [Bis04] As Nullable(Of DateTime)

    Public Property [Einsatzfarbe04] As Nullable(Of Integer)

    Public Property [Wunschbuchfarbe04] As Nullable(Of Integer)

    Public Property [WunschbuchKürzel04] As String

    Public Property [WunschbuchBezeichnung04] As String

    Public Property [FehlzeitUID04] As Nullable(Of Guid)

    Public Property [FehlzeitKürzel04] As String

    Public Property [FehlzeitBezeichnung04] As String

    Public Property [FehlzeitFarbe04] As Nullable(Of Integer)

    Public Property [Infoitem04] As String

    Public Property [Stunden04] As Nullable(Of Double)

    Public Property [Pause04] As Nullable(Of Double)

    Public Property [Notiz04] As String

    Public Property [Von05] As Nullable(Of DateTime)

    Public Property [Bis05] As Nullable(Of DateTime)

    Public Property [Einsatzfarbe05] As Nullable(Of Integer)

    Public Property [Wunschbuchfarbe05] As Nullable(Of Integer)

    Public Property [WunschbuchKürzel05] As String

    Public Property [WunschbuchBezeichnung05] As String

    Public Property [FehlzeitUID05] As Nullable(Of Guid)

    Public Property [FehlzeitKürzel05] As String

    Public Property [FehlzeitBezeichnung05] As String

    Public Property [FehlzeitFarbe05] As Nullable(Of Integer)

    Public Property [Infoitem05] As String

    Public Property [Stunden05] As Nullable(Of Double)

    Public Property [Pause05] As Nullable(Of Double)

    Public Property [Notiz05] As String

    ''' <summary>
    ''' Group 06 is the last numbered slot.
    ''' </summary>
    Public Property [Von06] As Nullable(Of DateTime)

    Public Property [Bis06] As Nullable(Of DateTime)

    Public Property [Einsatzfarbe06] As Nullable(Of Integer)

    Public Property [Wunschbuchfarbe06] As Nullable(Of Integer)

    Public Property [WunschbuchKürzel06] As String

    Public Property [WunschbuchBezeichnung06] As String

    Public Property [FehlzeitUID06] As Nullable(Of Guid)

    Public Property [FehlzeitKürzel06] As String

    Public Property [FehlzeitBezeichnung06] As String

    Public Property [FehlzeitFarbe06] As Nullable(Of Integer)

    Public Property [Infoitem06] As String

    Public Property [Stunden06] As Nullable(Of Double)

    Public Property [Pause06] As Nullable(Of Double)

    Public Property [Notiz06] As String

    ''' <summary>
    ''' These reference properties are Overridable, so a derived class may replace their accessors;
    ''' here they are plain auto-properties.
    ''' </summary>
    Public Overridable Property [ADR_Beschäftigungen] As ADR_Beschäftigungen

    ''' <summary>
    ''' There are seven ADR_Fehlzeiten references, the first unsuffixed and the rest numbered 1 to
    ''' 6. The class does not bind any of them to a particular numbered group.
    ''' </summary>
    Public Overridable Property [ADR_Fehlzeiten] As ADR_Fehlzeiten

    Public Overridable Property [ADR_Fehlzeiten1] As ADR_Fehlzeiten

    Public Overridable Property [ADR_Fehlzeiten2] As ADR_Fehlzeiten

    Public Overridable Property [ADR_Fehlzeiten3] As ADR_Fehlzeiten

    Public Overridable Property [ADR_Fehlzeiten4] As ADR_Fehlzeiten

    Public Overridable Property [ADR_Fehlzeiten5] As ADR_Fehlzeiten

    ''' <summary>
    ''' ADR_Fehlzeiten6 ends the list. References and groups are declared separately, so adding a
    ''' group does not add a reference.
    ''' </summary>
    Public Overridable Property [ADR_Fehlzeiten6] As ADR_Fehlzeiten
End Class
