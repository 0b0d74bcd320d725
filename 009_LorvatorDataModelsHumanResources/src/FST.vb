''' <summary>
''' Holds one record of contact, address, colour, sort and licence-like text values, generic string
''' slots and seven weekday flags as mutable auto-properties with no logic, plus a reference to an
''' FST_Organisationen object.
''' </summary>
Public Class FST
    Public Property OrganisationUID As Guid
    Public Property Bezeichnung As String
    Public Property Firma As String
    Public Property Strasse As String
    Public Property Plz As String
    Public Property Ort As String
    Public Property Telefon As String
    Public Property Email As String
    Public Property Website As String
    ''' <summary>
    ''' Nullable, so an unset value stays Nothing, whereas Farbe is a plain Integer and reads 0 when
    ''' never set.
    ''' </summary>
    Public Property Tagesfarbe As Integer?
    Public Property BuchungsdatumWechsel As TimeSpan
    Public Property Farbe As Integer
    Public Property SortNr As Integer
    Public Property Storno As Boolean?
    Public Property rFirma As String
    Public Property rInhaber As String
    Public Property rKNr As Integer?
    Public Property rSerNr As String
    ''' <summary>
    ''' The H_int and H_dbl slots are typed String despite their names, so no numeric parsing or
    ''' range check happens here.
    ''' </summary>
    Public Property H_int1 As String
    Public Property H_int2 As String
    Public Property H_int3 As String
    Public Property H_int4 As String
    Public Property H_int5 As String
    Public Property H_int6 As String
    Public Property H_int7 As String
    Public Property H_int8 As String
    Public Property H_int9 As String
    Public Property H_int10 As String
    Public Property H_dbl1 As String
    Public Property H_dbl2 As String
    Public Property H_dbl3 As String
    Public Property H_dbl4 As String
    Public Property H_dbl5 As String
    Public Property H_dbl6 As String
    Public Property H_dbl7 As String
    Public Property H_dbl8 As String
    Public Property H_dbl9 As String
    Public Property H_dbl10 As String
    Public Property H_str1 As String
    Public Property H_str2 As String
    Public Property H_str3 As String
    Public Property H_str4 As String
    Public Property H_str5 As String
    ''' <summary>
    ''' Each weekday flag is a non-nullable Boolean and starts False.
    ''' </summary>
    Public Property showMO() As Boolean
    Public Property showDI() As Boolean
    Public Property showMI() As Boolean
    Public Property showDO() As Boolean
    Public Property showFR() As Boolean
    Public Property showSA() As Boolean
    Public Property showSO() As Boolean

    ''' <summary>
    ''' Nothing in this class keeps this reference in step with OrganisationUID.
    ''' </summary>
    Public Overridable Property FST_Organisationen As FST_Organisationen

#Region "Constructors"
    Public Sub New()

    End Sub
#End Region
End Class
