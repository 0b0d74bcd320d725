' Holds display settings for taskboard tiles: which data drives each tile's back color, symbol and
' footer, plus tile width, height and font size. Each setter stores the new value and calls the
' inherited OnPropertyChanged only when the value actually differs, so listeners get one
' notification per real change.
Imports System.ComponentModel
Imports ExtensionMethods

Namespace TaskManagement

Public Class TaskboardView
    Inherits NotifierObject

    ''' <summary>
    ''' Defaults are back color from Priority, symbol from State and footer from Day, as set in the
    ''' field initializers below.
    ''' </summary>
    Public Enum BackColorSources
        None
        Priority
        Project
        Context
    End Enum

    Public Enum FooterSources
        Day
        CreatorName
        EditorName
    End Enum

    Public Enum SymbolSources
        None
        Editor
        Creator
        State
        Project
    End Enum


    Private _backColorSource As BackColorSources = BackColorSources.Priority

    Public Property BackColorSource As BackColorSources
        Get
            Return _backColorSource
        End Get
        Set(ByVal value As BackColorSources)
            ' The inequality check suppresses notifications when the same value is reassigned; for
            ' example, setting Priority while Priority is already active raises nothing.
            If _backColorSource <> value Then
                _backColorSource = value
                OnPropertyChanged()
            End If
        End Set
    End Property


    Private _symbolSource As SymbolSources = SymbolSources.State

    Public Property SymbolSource As SymbolSources
        Get
            Return _symbolSource
        End Get
        Set(ByVal value As SymbolSources)
            If _symbolSource <> value Then
                _symbolSource = value
                OnPropertyChanged()
            End If
        End Set
    End Property


    Private _footerSource As FooterSources = FooterSources.Day

    Public Property FooterSource As FooterSources
        Get
            Return _footerSource
        End Get
        Set(ByVal value As FooterSources)
            If _footerSource <> value Then
                _footerSource = value
                OnPropertyChanged()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Initial tile size is 248 by 120. There is no range check, so zero or negative values are
    ''' stored and announced as given.
    ''' </summary>
    Private _tileWidth As Int32 = 248

    Public Property TileWidth As Int32
        Get
            Return _tileWidth
        End Get
        Set(ByVal value As Int32)
            If _tileWidth <> value Then
                _tileWidth = value
                OnPropertyChanged()
            End If
        End Set
    End Property


    Private _tileHeight As Int32 = 120

    Public Property TileHeight As Int32
        Get
            Return _tileHeight
        End Get
        Set(ByVal value As Int32)
            If _tileHeight <> value Then
                _tileHeight = value
                OnPropertyChanged()
            End If
        End Set
    End Property


    Private _tileFontSize As Single = 8.5F

    Public Property TileFontSize As Single
        Get
            Return _tileFontSize
        End Get
        Set(ByVal value As Single)
            ' Compared exactly as Single: replacing 8.5 with 8.5 raises nothing, while replacing
            ' 8.5 with 8.51 raises a change.
            If _tileFontSize <> value Then
                _tileFontSize = value
                OnPropertyChanged()
            End If
        End Set
    End Property

End Class

End Namespace
