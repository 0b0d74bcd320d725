''' <summary>
''' Holds one assignment of an FST_Rollen to an FST_Benutzer, with its own Guid key, both Guid keys
''' of the linked objects, an Aktiviert flag and an optional period from ZeitraumVon to ZeitraumBis.
''' Every property passes straight through to its private field. Nothing ties Aktiviert to the
''' period, and nothing ties the keys to the referenced objects, so a caller that needs them
''' consistent has to set each one.
''' </summary>
Public Class FST_Benutzerrollen
#Region "Privat"
    Private _BenutzerrolleUID As System.Guid
    Private _BenutzerUID As System.Guid
    Private _RolleUID As System.Guid
    Private _Aktiviert As Boolean
    ''' <summary>
    ''' Either bound may be Nothing, which leaves that side open. The setters store a ZeitraumVon
    ''' later than ZeitraumBis unchanged.
    ''' </summary>
    Private _ZeitraumVon As Nullable(Of DateTime)
    Private _ZeitraumBis As Nullable(Of DateTime)

#End Region
#Region "Öffentlich"
    Public Property BenutzerrolleUID() As Guid
        Get
            Return _BenutzerrolleUID
        End Get
        Set(ByVal value As Guid)
            _BenutzerrolleUID = value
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

    Public Property RolleUID() As Guid
        Get
            Return _RolleUID
        End Get
        Set(ByVal value As Guid)
            _RolleUID = value
        End Set
    End Property

    Public Property Aktiviert() As Boolean
        Get
            Return _Aktiviert
        End Get
        Set(ByVal value As Boolean)
            _Aktiviert = value
        End Set
    End Property

    Public Property ZeitraumVon() As Nullable(Of DateTime)
        Get
            Return _ZeitraumVon
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _ZeitraumVon = value
        End Set
    End Property

    Public Property ZeitraumBis() As Nullable(Of DateTime)
        Get
            Return _ZeitraumBis
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _ZeitraumBis = value
        End Set
    End Property

#End Region
#Region "Navigation Property"
    Private _FST_Benutzer As FST_Benutzer
    Public Overridable Property FST_Benutzer() As FST_Benutzer
        Get
            Return _FST_Benutzer
        End Get
        Set(ByVal value As FST_Benutzer)
            _FST_Benutzer = value
        End Set
    End Property

    ''' <summary>
    ''' As with FST_Benutzer above, this reference is set separately from RolleUID. Being
    ''' Overridable, it can be supplied by a derived type instead of the field.
    ''' </summary>
    Private _FST_Rollen As FST_Rollen
    Public Overridable Property FST_Rollen() As FST_Rollen
        Get
            Return _FST_Rollen
        End Get
        Set(ByVal value As FST_Rollen)
            _FST_Rollen = value
        End Set
    End Property
#End Region

End Class
