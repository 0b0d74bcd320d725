''' <summary>
''' Holds four Boolean flags (Lesen, Schreiben, Löschen and Storno) for one combination of three
''' Guid values: BenutzerUID, BetriebUID and AbteilungUID. It also holds object references to the
''' matching FST_Benutzer, FST_Betriebe and FST_Abteilungen. Each property only reads or writes its
''' own field, so no flag implies another; for example, Schreiben can be True while Lesen is False.
''' The class declares no Guid of its own for the record, so the three key values are the only
''' values that identify it.
''' </summary>
Public Class FST_Benutzerrechte
#Region "Privat"
    Private _BenutzerUID As System.Guid
    Private _BetriebUID As System.Guid
    Private _AbteilungUID As System.Guid
    ''' <summary>
    ''' All four flags are False until they are set, so a newly constructed instance grants none of
    ''' them.
    ''' </summary>
    Private _Lesen As Boolean
    Private _Schreiben As Boolean
    Private _Löschen As Boolean
    Private _Storno As Boolean


#End Region
#Region "Öffentlich"
    Public Property BenutzerUID() As Guid
        Get
            Return _BenutzerUID
        End Get
        Set(ByVal value As Guid)
            _BenutzerUID = value
        End Set
    End Property

    Public Property BetriebUID() As Guid
        Get
            Return _BetriebUID
        End Get
        Set(ByVal value As Guid)
            _BetriebUID = value
        End Set
    End Property

    Public Property AbteilungUID() As Guid
        Get
            Return _AbteilungUID
        End Get
        Set(ByVal value As Guid)
            _AbteilungUID = value
        End Set
    End Property

    Public Property Lesen() As Boolean
        Get
            Return _Lesen
        End Get
        Set(ByVal value As Boolean)
            _Lesen = value
        End Set
    End Property

    Public Property Schreiben() As Boolean
        Get
            Return _Schreiben
        End Get
        Set(ByVal value As Boolean)
            _Schreiben = value
        End Set
    End Property

    Public Property Löschen() As Boolean
        Get
            Return _Löschen
        End Get
        Set(ByVal value As Boolean)
            _Löschen = value
        End Set
    End Property

    Public Property Storno() As Boolean
        Get
            Return _Storno
        End Get
        Set(ByVal value As Boolean)
            _Storno = value
        End Set
    End Property

#End Region
#Region "Navigation Property"
    Private _FST_Abteilungen As FST_Abteilungen
    ''' <summary>
    ''' Each of the three navigation properties is independent of its Guid. Setting FST_Abteilungen
    ''' does not update AbteilungUID, and the reverse is also true, so both must be assigned to stay
    ''' consistent. Overridable allows a derived type to supply these values in place of the backing
    ''' fields.
    ''' </summary>
    Public Overridable Property FST_Abteilungen() As FST_Abteilungen
        Get
            Return _FST_Abteilungen
        End Get
        Set(ByVal value As FST_Abteilungen)
            _FST_Abteilungen = value
        End Set
    End Property

    Private _FST_Benutzer As FST_Benutzer
    Public Overridable Property FST_Benutzer() As FST_Benutzer
        Get
            Return _FST_Benutzer
        End Get
        Set(ByVal value As FST_Benutzer)
            _FST_Benutzer = value
        End Set
    End Property

    Private _FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Betriebe() As FST_Betriebe
        Get
            Return _FST_Betriebe
        End Get
        Set(ByVal value As FST_Betriebe)
            _FST_Betriebe = value
        End Set
    End Property
#End Region

End Class
