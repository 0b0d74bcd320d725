Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Klasse, welche eine Adresse repräsentiert.
''' </summary>
Public Class Adressen

    ''' <summary>
    ''' The database generates this key on insert, so Entity Framework leaves it out of the INSERT
    ''' and reads it back afterwards; a value set beforehand is not stored. LinkTyp together with
    ''' LinkUID is the only tie to the owning record: there is no navigation property, and a null
    ''' LinkUID leaves the address unattached.
    ''' </summary>
    <DatabaseGeneratedAttribute(DatabaseGeneratedOption.Identity)>
    Public Property AdressUID As Guid
    ''' <summary>
    ''' Entscheidet, welche Gegenstelle dieser Datensatz hat.
    ''' </summary>
    Public Property LinkTyp As Integer
    ''' <summary>
    ''' Unique identifier nach welchem der verlinkte Datensatz identifiziert wird.
    ''' </summary>
    Public Property LinkUID As Guid?
    ''' <summary>
    ''' Anzuzeigender Straßenname, um die Adresse später identifizieren zu können.
    ''' </summary>
    Public Property Strasse As String
    ''' <summary>
    ''' Zusatz zur Stadtbezeichnung (z. B.: am Handelshafen)
    ''' </summary>
    Public Property Zusatz As String
    ''' <summary>
    ''' Postleitzahl des Ortes
    ''' </summary>
    Public Property PLZ As String
    ''' <summary>
    ''' Ort in welchem sich die Adresse befindet.
    ''' </summary>
    Public Property Ort As String
    ''' <summary>
    ''' Unique identifier nach welchem das Land für die Adresse identifiziert wird.
    ''' </summary>
    Public Property Land As Integer
    ''' <summary>
    ''' Beginn der Gültigkeit dieser Adresse.
    ''' </summary>
    Public Property GültigVon As DateTime?
    ''' <summary>
    ''' Ende der Gültigkeit der Adresse.
    ''' </summary>
    Public Property GültigBis As DateTime?
    ''' <summary>
    ''' In 8 Stufen einteilbare Sichtbarkeit des Datensatzes. Wird maschinell gesetzt.
    ''' </summary>
    Public Property Sichtbarkeitslevel As Integer
    ''' <summary>
    ''' Teilt mit, ob diese Adresse die Standardadresse des verknüpften Datensatzes ist.
    ''' </summary>
    Public Property IstStandard As Boolean
End Class
