' Holds one record that links an FST_Benutzer to an integer ProgId, with an Aktiv flag and an
' optional validity window from GültigAb to GültigBis. Every property reads or writes its private
' field directly, with no checks or side effects, so the properties can be set in any order. The
' record has its own Guid key. BenutzerUID and the FST_Benutzer reference are two separate values,
' and setting one does not change the other.
Imports System.ComponentModel.DataAnnotations

Public Class FST_BenutzerProgramme
#Region "Privat"
    Private _BenutzerProgrammUID As System.Guid
    Private _BenutzerUID As System.Guid
    Private _ProgId As Integer
    Private _Aktiv As Boolean
    ''' <summary>
    ''' Nothing means that side of the window is open. The setters accept any pair as given,
    ''' including a GültigAb later than GültigBis.
    ''' </summary>
    Private _GültigAb As Nullable(Of DateTime)
    Private _GültigBis As Nullable(Of DateTime)

#End Region
#Region "Öffentlich"
    Public Property BenutzerProgrammUID() As Guid
        Get
            Return _BenutzerProgrammUID
        End Get
        Set(ByVal value As Guid)
            _BenutzerProgrammUID = value
        End Set
    End Property

    Public Property BenutzerUID() As Guid
        Get
            Return _BenutzerUID
        End Get
        Set(ByVal value As Guid)
            _BenutzerUID = value
        End Set
    End Property

    Public Property ProgId() As Integer
        Get
            Return _ProgId
        End Get
        Set(ByVal value As Integer)
            _ProgId = value
        End Set
    End Property

    Public Property Aktiv() As Boolean
        Get
            Return _Aktiv
        End Get
        Set(ByVal value As Boolean)
            _Aktiv = value
        End Set
    End Property

    Public Property GültigAb() As Nullable(Of DateTime)
        Get
            Return _GültigAb
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _GültigAb = value
        End Set
    End Property

    Public Property GültigBis() As Nullable(Of DateTime)
        Get
            Return _GültigBis
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _GültigBis = value
        End Set
    End Property

#End Region
#Region "Navigation Property"
    Private _FST_Benutzer As FST_Benutzer
    ''' <summary>
    ''' Assigning this object leaves BenutzerUID unchanged, so the key and the reference match only
    ''' if the caller sets both. Because the property is Overridable, a derived type can replace
    ''' these accessors.
    ''' </summary>
    Public Overridable Property FST_Benutzer() As FST_Benutzer
        Get
            Return _FST_Benutzer
        End Get
        Set(ByVal value As FST_Benutzer)
            _FST_Benutzer = value
        End Set
    End Property
#End Region

End Class
