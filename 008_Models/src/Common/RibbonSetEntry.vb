' Maps one item of a ribbon or bar onto a page (Kategorie) and a group (Gruppe) within a ribbon
' set. The page and group properties read and write straight through to those linked objects and
' store no values of their own, so Kategorie and Gruppe must be assigned first. When a link is
' missing, the getters return the type's default and the setters silently drop the value.
Namespace Common
Public Class RibbonSetEntry
    ''' <summary>
    ''' PageUID and KategorieUID are two names for the same Kategorie.CategoryUID, so writing either
    ''' one changes both.
    ''' </summary>
    Property PageUID As Guid
        Get
            If Me.Kategorie Is Nothing Then
                ' Nothing converts to Guid.Empty here, so a missing page cannot be told apart from
                ' an empty key.
                Return Nothing
            End If

            Return Me.Kategorie.CategoryUID
        End Get
        Set(value As Guid)
            If Me.Kategorie Is Nothing Then
                Return
            End If

            Me.Kategorie.CategoryUID = value
        End Set
    End Property

    Property KategorieUID As Guid
        Get
            If Me.Kategorie Is Nothing Then
                Return Nothing
            End If

            Return Me.Kategorie.CategoryUID
        End Get
        Set(value As Guid)
            If Me.Kategorie Is Nothing Then
                Return
            End If

            Me.Kategorie.CategoryUID = value
        End Set
    End Property

    ''' <summary>
    ''' Page reads and writes Kategorie.Name, so setting it renames the linked category object
    ''' itself.
    ''' </summary>
    Property Page As String
        Get
            If Me.Kategorie Is Nothing Then
                Return Nothing
            End If

            Return Me.Kategorie.Name
        End Get
        Set(value As String)
            If Me.Kategorie Is Nothing Then
                Return
            End If

            Me.Kategorie.Name = value
        End Set
    End Property


    Property Group As String
        Get
            If Me.Gruppe Is Nothing Then
                Return Nothing
            End If

            Return Me.Gruppe.Name
        End Get
        Set(value As String)
            If Me.Gruppe Is Nothing Then
                Return
            End If

            Me.Gruppe.Name = value
        End Set
    End Property

    ''' <summary>
    ''' GroupUID and GruppeUID both pass through to Gruppe.GroupUID, so they always agree.
    ''' </summary>
    Property GroupUID As Guid
        Get
            If Me.Gruppe Is Nothing Then
                Return Nothing
            End If

            Return Me.Gruppe.GroupUID
        End Get
        Set(value As Guid)
            If Me.Gruppe Is Nothing Then
                Return
            End If

            Me.Gruppe.GroupUID = value
        End Set
    End Property

    Property GruppeUID As Guid
        Get
            If Me.Gruppe Is Nothing Then
                Return Nothing
            End If

            Return Me.Gruppe.GroupUID
        End Get
        Set(value As Guid)
            If Me.Gruppe Is Nothing Then
                Return
            End If

            Me.Gruppe.GroupUID = value
        End Set
    End Property


    ''' <summary>
    ''' Zuordnung auf das entsprechende Element des Bar/Ribbon.
    ''' </summary>
    Property BarItem As String

    ''' <summary>
    ''' GUID des Ribbon Set Eintrags.
    ''' </summary>
    Property RibbonSetEntryUID As Guid

    ''' <summary>
    ''' Zugehöriges Set.
    ''' </summary>
    Property RibbonSetUID As Guid

    ''' <summary>
    ''' Verlinkung zum Registerblatt (Category/Tab).
    ''' </summary>
    Property Kategorie As Category

    ''' <summary>
    ''' Verlinkung zur Gruppe
    ''' </summary>
    Property Gruppe As Group

    Property BarItemKey As BarItemKeyEnum

    ''' <summary>
    ''' Sortierfolge
    ''' </summary>
    Property SortId As Integer

End Class
End Namespace
