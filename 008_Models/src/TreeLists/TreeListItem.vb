Imports HumanResourcesEnums

Namespace TreeLists

    ''' <summary>
    ''' One entry of a task list. ParentItemUID and RootItemUID build the tree, and the item raises
    ''' events when its parent or its sort position changes.
    ''' </summary>
    Public Class TreeListItem

        Public Delegate Sub ItemParentChangedEventHandler(item As TreeListItem)
        Public Delegate Sub ItemSortChangedEventHandler(item As TreeListItem)

#Region "Constructor"
        Public Property ItemUID As Guid
        Public Property TreeListUID As Guid?
        Public Property RootItemUID As Guid?

        Public Event ItemParentChanged As ItemParentChangedEventHandler
        ''' <summary>
        ''' This is public, so callers can raise the event without changing the parent.
        ''' </summary>
        Public Sub OnItemParentChanged()
            RaiseEvent ItemParentChanged(Me)
        End Sub


        Private _parentItemUID As Guid?
        Public Property ParentItemUID As Guid?
            Get
                Return _parentItemUID
            End Get
            Set(value As Guid?)
                ' Nullable values are compared by value, so going from Nothing to a key or back
                ' counts as a change. Assigning the same value raises nothing.
                If Not Equals(_parentItemUID, value) Then
                    _parentItemUID = value
                    ' The event is raised after the field is set, so handlers read the new parent
                    ' from the item.
                    OnItemParentChanged()
                End If
            End Set
        End Property

        Public Event ItemSortChanged As ItemSortChangedEventHandler
        Public Sub OnItemSortChanged()
            RaiseEvent ItemSortChanged(Me)
        End Sub

        Private _sortId As Integer
        Public Property SortId As Integer
            Get
                Return _sortId
            End Get
            Set(value As Integer)
                ' Only a real change raises ItemSortChanged, so reassigning the current position
                ' does not trigger a re-sort.
                If _sortId <> value Then
                    _sortId = value
                    ' The event is raised after the field is set, so handlers see the new SortId.
                    OnItemSortChanged()
                End If
            End Set
        End Property

#End Region

#Region "Properties"
        ''' <summary> 
        ''' Titel des Eintrags
        ''' </summary> 
        Public Property Titel As String

        ''' <summary> 
        ''' Farbe der Zeile
        ''' </summary> 
        Public Property Color As Integer

        ''' <summary> 
        ''' Bemerkung
        ''' </summary> 
        Public Property Note As String

        ''' <summary> 
        ''' Menge
        ''' </summary> 
        Public Property Count As Integer

        ''' <summary> 
        ''' Menge Plan
        ''' </summary> 
        Public Property CountPlan As Integer

        ''' <summary> 
        ''' Preis
        ''' </summary> 
        Public Property Price As Single

        ''' <summary> 
        ''' Preis Plan
        ''' </summary> 
        Public Property PricePlan As Single

        ''' <summary> 
        ''' Preis gesamt
        ''' </summary> 
        ReadOnly Property PriceSum As Single
            Get
                ' Integer times Single gives a Single, for example Count 3 and Price 2.5 give 7.5.
                ' Single keeps only about seven significant digits, so large totals are rounded.
                Return Count * Price
            End Get
        End Property

        ''' <summary> 
        ''' Preis gesamt Plan
        ''' </summary> 
        ReadOnly Property PriceSumPlan As Single
            Get
                Return CountPlan * PricePlan
            End Get
        End Property

        ReadOnly Property CountDifference As Integer
            Get
                ' A positive value means less than planned, for example CountPlan 10 and Count 7
                ' give 3.
                Return CountPlan - Count
            End Get
        End Property

        ReadOnly Property PriceDifference As Single
            Get
                Return PricePlan - Price
            End Get
        End Property

        ReadOnly Property PriceSumDifference As Single
            Get
                ' Plan minus actual of the totals, for example 10 × 2.0 = 20 and 7 × 2.5 = 17.5
                ' give 2.5.
                Return PriceSumPlan - PriceSum
            End Get
        End Property


        ''' <summary> 
        ''' Kontakt Editor
        ''' </summary> 
        Public Property EditorUID As Guid?
        ''' <summary> 
        ''' Kontakt Editor
        ''' </summary> 
        Public Property EditorName As String
        ''' <summary> 
        ''' Kontakt Editor
        ''' </summary> 
        Public Property EditorShortName As String

        ''' <summary> 
        ''' Kontakt Assistent
        ''' </summary> 
        Public Property AssistentUID As Guid?
        ''' <summary> 
        ''' Kontakt Assistent
        ''' </summary> 
        Public Property AssistentName As String

        ''' <summary> 
        ''' Kontakt Creator
        ''' </summary> 
        Public Property CreatorUID As Guid
        ''' <summary> 
        ''' Kontakt Creator
        ''' </summary> 
        Public Property CreatorName As String
        ''' <summary> 
        ''' Kontakt Creationdate
        ''' </summary> 
        Public Property CreationDate As DateTime

        ''' <summary> 
        ''' Typ des Eintrags
        ''' </summary> 
        Public Property TypeUID As Guid?
        ''' <summary> 
        ''' Typ des Eintrags
        ''' </summary> 
        Public Property TypeName As String

        ''' <summary> 
        ''' To-Do Priorität
        ''' </summary> 
        Public Property Priority As TreeListItemPrioritäten

        ''' <summary> 
        ''' To-Do Markierung
        ''' </summary> 
        Public Property Mark As TreeListMarkierungen

        ''' <summary> 
        ''' Item dient als Vorlage
        ''' </summary> 
        Public Property Template As TreeListVorlage

        ''' <summary> 
        ''' To-Do FAvorit
        ''' </summary> 
        Public Property Favorite As TreeListItemFavorit

        ''' <summary> 
        ''' To-Do State
        ''' </summary> 
        Public Property State As TreeListItemState

        Property Checked As Boolean
            Get
                ' Any state other than Checked reads as False.
                If Me.State = TreeListItemState.Checked Then Return True
                Return False
            End Get
            Set(value As Boolean)
                ' Assigning False always writes Open, so any earlier state other than Checked is
                ' replaced.
                If value = True Then
                    Me.State = TreeListItemState.Checked
                Else
                    Me.State = TreeListItemState.Open
                End If
            End Set
        End Property

        Property IsFavorite As Boolean
            Get
                If Me.Favorite = TreeListItemFavorit.sehrHäufigesItem Then Return True
                Return False
            End Get
            Set(value As Boolean)
                If value = True Then
                    Me.Favorite = TreeListItemFavorit.sehrHäufigesItem
                Else
                    Me.Favorite = TreeListItemFavorit.keinFavorit
                End If
            End Set
        End Property

        '''<summary>
        ''' bestimmt werlche Tabelle validiert wird( z.B. MyProjectLinks, Documents, etc.)
        '''</summary>
        Public Property LinkTyp As TreeListLinkTyp

        '''<summary>
        ''' bestimmt welcher Eintrag in der validierten Tabelle validiert wird
        '''</summary>
        Public Property LinkUID As Guid?

        ''' <summary> 
        ''' Kontakt Partner
        ''' </summary> 
        Public Property PartnerUID As Guid?
        ''' <summary> 
        ''' Kontakt Partner
        ''' </summary> 
        Public Property PartnerName As String

        ''' <summary> 
        ''' Bereich
        ''' </summary> 
        Public Property CategoryUID As Guid?
        ''' <summary> 
        ''' Bereich
        ''' </summary> 
        Public Property CategoryName As String

        ''' <summary> 
        ''' Mandant
        ''' </summary> 
        Public Property GroupUID As Guid?
        ''' <summary> 
        ''' Mandant
        ''' </summary> 
        Public Property GroupName As String


#End Region
    End Class

End Namespace
