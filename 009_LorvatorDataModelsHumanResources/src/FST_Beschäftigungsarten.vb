' Holds one entry with a Guid key, a Bezeichnung text, a shorter Kürzel text, an integer SortId,
' an integer Farbe and a Storno flag. Each property only returns or stores its private field.
Imports System.ComponentModel.DataAnnotations

Public Class FST_Beschäftigungsarten
#Region "Privat"
    Private _BeschäftigungsartUID As System.Guid
    ''' <summary>
    ''' Both strings are Nothing until they are set. The setters store any value without trimming or
    ''' length checks.
    ''' </summary>
    Private _Bezeichnung As String
    Private _Kürzel As String
    Private _SortId As Integer
    ''' <summary>
    ''' Farbe is kept as a plain Integer. Nothing here converts or limits it, so any Int32 value is
    ''' stored as given.
    ''' </summary>
    Private _Farbe As Integer
    Private _Storno As Boolean

#End Region
#Region "Öffentlich"
    Public Property BeschäftigungsartUID() As Guid
        Get
            Return _BeschäftigungsartUID
        End Get
        Set(ByVal value As Guid)
            _BeschäftigungsartUID = value
        End Set
    End Property

    Public Property Bezeichnung() As String
        Get
            Return _Bezeichnung
        End Get
        Set(ByVal value As String)
            _Bezeichnung = value
        End Set
    End Property

    Public Property Kürzel() As String
        Get
            Return _Kürzel
        End Get
        Set(ByVal value As String)
            _Kürzel = value
        End Set
    End Property

    Public Property SortId() As Integer
        Get
            Return _SortId
        End Get
        Set(ByVal value As Integer)
            _SortId = value
        End Set
    End Property

    Public Property Farbe() As Integer
        Get
            Return _Farbe
        End Get
        Set(ByVal value As Integer)
            _Farbe = value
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
End Class
