' Backs a screen for editing four kinds of metadata: states, types, categories and groups. The
' constructor stores up to four optional edit commands. It then fills four lists of name/value
' pairs, each built from a fixed subset of its enum, with display names taken from the names
' service. Each of the four selected-value properties starts at a preset member and notifies
' bindings only when its value actually changes. The Edit methods hand the currently selected
' value to the matching command and do nothing when that command was not supplied.
Imports HumanResourcesEnums
Imports Models.Common
Imports System.Collections.Generic
Imports System.Linq

Imports ViewModels.Common
Imports ViewModels.Services

Namespace Solrotro
Public Class EditMetaDataViewModel
    Inherits ViewModelBase

#Region "Private member vars"

    ''' <summary>
    ''' These empty lists are replaced wholesale by LoadEnums, which the constructor calls, rather
    ''' than being filled in place.
    ''' </summary>
    Private _stateTypes As New List(Of NameValuePair(Of HumanResourcesEnums.StatuswerteTypen))
    Private _typeTypes As New List(Of NameValuePair(Of HumanResourcesEnums.TypTypen))
    Private _categoryTypes As New List(Of NameValuePair(Of HumanResourcesEnums.KategorieTypen))
    Private _groupTypes As New List(Of NameValuePair(Of HumanResourcesEnums.GruppeTypen))

    ''' <summary>
    ''' These are the preset selections. Each default is a member of the matching list built in
    ''' LoadEnums; for example, Customer is the first state offered.
    ''' </summary>
    Private _stateTyp As HumanResourcesEnums.StatuswerteTypen = HumanResourcesEnums.StatuswerteTypen.Customer
    Private _typeTyp As HumanResourcesEnums.TypTypen = HumanResourcesEnums.TypTypen.Project
    Private _categoryTyp As HumanResourcesEnums.KategorieTypen = HumanResourcesEnums.KategorieTypen.Project
    Private _groupTyp As HumanResourcesEnums.GruppeTypen = HumanResourcesEnums.GruppeTypen.Project


    ''' <summary>
    ''' Any of these commands may be Nothing, in which case the matching Edit method does nothing.
    ''' </summary>
    Private _editStatesCommand As IEditStatesCommand
    Private _editTypesCommand As IEditTypesCommand
    Private _editCategoriesCommand As IEditCategoriesCommand
    Private _editGroupsCommand As IEditGroupsCommand

#End Region

#Region "Public properties"

    Public ReadOnly Property StateTypes As IEnumerable(Of NameValuePair(Of HumanResourcesEnums.StatuswerteTypen))
        Get
            Return _stateTypes
        End Get
    End Property

    Public ReadOnly Property TypeTypes As IEnumerable(Of NameValuePair(Of HumanResourcesEnums.TypTypen))
        Get
            Return _typeTypes
        End Get
    End Property

    Public ReadOnly Property CategoryTypes As IEnumerable(Of NameValuePair(Of HumanResourcesEnums.KategorieTypen))
        Get
            Return _categoryTypes
        End Get
    End Property

    Public ReadOnly Property GroupTypes As IEnumerable(Of NameValuePair(Of HumanResourcesEnums.GruppeTypen))
        Get
            Return _groupTypes
        End Get
    End Property


    ''' <summary>
    ''' Change notification fires only for a different value, so assigning the current value is
    ''' silent; the other three selection properties follow the same rule.
    ''' </summary>
    Public Property StateTyp As HumanResourcesEnums.StatuswerteTypen
        Get
            Return _stateTyp
        End Get
        Set(ByVal value As HumanResourcesEnums.StatuswerteTypen)
            If _stateTyp <> value Then
                _stateTyp = value
                OnPropertyChanged(NameOf(StateTyp))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The property is named TypTyp but backed by _typeTyp; the string passed through NameOf must
    ''' match this property's name for bindings to refresh.
    ''' </summary>
    Public Property TypTyp As HumanResourcesEnums.TypTypen
        Get
            Return _typeTyp
        End Get
        Set(ByVal value As HumanResourcesEnums.TypTypen)
            If _typeTyp <> value Then
                _typeTyp = value
                OnPropertyChanged(NameOf(TypTyp))
            End If
        End Set
    End Property

    Public Property CategoryTyp As HumanResourcesEnums.KategorieTypen
        Get
            Return _categoryTyp
        End Get
        Set(ByVal value As HumanResourcesEnums.KategorieTypen)
            If _categoryTyp <> value Then
                _categoryTyp = value
                OnPropertyChanged(NameOf(CategoryTyp))
            End If
        End Set
    End Property

    Public Property GroupTyp As HumanResourcesEnums.GruppeTypen
        Get
            Return _groupTyp
        End Get
        Set(ByVal value As HumanResourcesEnums.GruppeTypen)
            If _groupTyp <> value Then
                _groupTyp = value
                OnPropertyChanged(NameOf(GroupTyp))
            End If
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Only the names service is required. It is used here once and not stored, so the display
    ''' names stay fixed until LoadEnums is called again with a service.
    ''' </summary>
    Sub New(enumNamesService As IEnumNamesService,
            Optional editStatesCommand As IEditStatesCommand = Nothing,
            Optional editTypesCommand As IEditTypesCommand = Nothing,
            Optional editCategoriesCommand As IEditCategoriesCommand = Nothing,
            Optional editGroupsCommand As IEditGroupsCommand = Nothing)
        _editStatesCommand = editStatesCommand
        _editTypesCommand = editTypesCommand
        _editCategoriesCommand = editCategoriesCommand
        _editGroupsCommand = editGroupsCommand

        LoadEnums(enumNamesService)
    End Sub

    ''' <summary>
    ''' Builds each list from a hand-picked set of enum values rather than from every member, so
    ''' only the values listed here can be chosen. Calling it again replaces all four lists but
    ''' raises no change notification for the list properties.
    ''' </summary>
    Public Sub LoadEnums(enumNamesService As IEnumNamesService)
        Dim states As List(Of HumanResourcesEnums.StatuswerteTypen) = New List(Of HumanResourcesEnums.StatuswerteTypen) From {
            StatuswerteTypen.Customer,
            StatuswerteTypen.Sales,
            StatuswerteTypen.Request,
            StatuswerteTypen.Terminated
        }
        ' CreateList receives the values in the order written above and gets each display text
        ' from enumNamesService.GetName.
        _stateTypes = NameValuePair(Of HumanResourcesEnums.StatuswerteTypen).CreateList(Function(s) enumNamesService.GetName(s), states)

        Dim types As List(Of HumanResourcesEnums.TypTypen) = New List(Of HumanResourcesEnums.TypTypen) From {
            TypTypen.Project,
            TypTypen.Activity,
            TypTypen.Issue,
            TypTypen.Lead
        }
        _typeTypes = NameValuePair(Of HumanResourcesEnums.TypTypen).CreateList(Function(s) enumNamesService.GetName(s), types)

        Dim categories As List(Of HumanResourcesEnums.KategorieTypen) = New List(Of HumanResourcesEnums.KategorieTypen) From {
            KategorieTypen.Project,
            KategorieTypen.Activity,
            KategorieTypen.Issue,
            KategorieTypen.Sales,
            KategorieTypen.Campaign,
            KategorieTypen.Presales
        }
        _categoryTypes = NameValuePair(Of HumanResourcesEnums.KategorieTypen).CreateList(Function(s) enumNamesService.GetName(s), categories)

        Dim groups As List(Of HumanResourcesEnums.GruppeTypen) = New List(Of HumanResourcesEnums.GruppeTypen) From {
            GruppeTypen.Project,
            GruppeTypen.Activity,
            GruppeTypen.Issue,
            GruppeTypen.Knowledge,
            GruppeTypen.Sales,
            GruppeTypen.Presales
        }
        _groupTypes = NameValuePair(Of HumanResourcesEnums.GruppeTypen).CreateList(Function(s) enumNamesService.GetName(s), groups)

    End Sub

#Region "Private functions"


#End Region


#Region "Public functions"

    ''' <summary>
    ''' Passes _stateTyp as it stands at call time, so StateTyp must be set before this runs; the
    ''' other Edit methods work the same way with their own selection.
    ''' </summary>
    Public Sub EditStates()
        If _editStatesCommand IsNot Nothing Then
            _editStatesCommand.EditStates(_stateTyp)
        End If
    End Sub

    Public Sub EditTypes()
        If _editTypesCommand IsNot Nothing Then
            _editTypesCommand.EditTypes(_typeTyp)
        End If
    End Sub

    Public Sub EditCategories()
        If _editCategoriesCommand IsNot Nothing Then
            _editCategoriesCommand.EditCategories(_categoryTyp)
        End If
    End Sub

    Public Sub EditGroups()
        If _editGroupsCommand IsNot Nothing Then
            _editGroupsCommand.EditGroups(_groupTyp)
        End If
    End Sub

#End Region

End Class
End Namespace
