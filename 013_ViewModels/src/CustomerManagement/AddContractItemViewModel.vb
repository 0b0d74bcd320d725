' Collects the input for one contract item and turns it into a ContractItem. LoadArticlesAsync
' fills Articles with the articles valid today. It runs the query on a background task. The user
' then picks an article, a quantity, a gross price and a validity period. Picking an article
' resets PriceBrutto to that article's standard gross amount, and every change to Amount or
' PriceBrutto also announces PriceTotal. GetContractItem reads the private fields directly and
' returns Nothing until an article is selected.
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Class AddContractItemViewModel
        Inherits ViewModelBase

#Region "Private Fields"

        ''' <summary>
        ''' Starts as an empty list, so bindings see an empty collection rather than Nothing before
        ''' the first load.
        ''' </summary>
        Private _articles As IEnumerable(Of FST_Vertragsartikel) = New List(Of FST_Vertragsartikel)
        Private _selectedArticle As FST_Vertragsartikel
        ''' <summary>
        ''' Defaults to a quantity of one, so PriceTotal equals the unit price right after an
        ''' article is picked.
        ''' </summary>
        Private _amount As Int32 = 1
        Private _priceBrutto As Single
        ''' <summary>
        ''' Defaults to today with the time part removed.
        ''' </summary>
        Private _validFrom As Date = Date.Now.Date
        ''' <summary>
        ''' Nothing means the item has no end date.
        ''' </summary>
        Private _validTo As Date?
        ''' <summary>
        ''' Invoked once per load to create a fresh context, which GetArticles disposes.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

#End Region ' Private Fields

#Region "Public Properties"

        Public Property Articles As IEnumerable(Of FST_Vertragsartikel)
            Get
                Return _articles
            End Get
            Set
                If Not Equals(_articles, Value) Then
                    _articles = Value
                    OnPropertyChanged(NameOf(Articles))
                End If
            End Set
        End Property

        Public Property SelectedArticle As FST_Vertragsartikel
            Get
                Return _selectedArticle
            End Get
            Set
                ' A new selection overwrites any price the user typed. An article with
                ' StandardBetragBrutto 12.5 sets PriceBrutto to 12.5, and clearing the selection
                ' sets it to 0. The PriceBrutto setter then raises PriceTotal itself.
                If Not Equals(_selectedArticle, Value) Then
                    _selectedArticle = Value
                    OnPropertyChanged(NameOf(SelectedArticle))
                    OnPropertyChanged(NameOf(IsArticleSelected))
                    ' select new default price
                    PriceBrutto = If(Value?.StandardBetragBrutto, 0F)
                End If
            End Set
        End Property

        Public ReadOnly Property IsArticleSelected As Boolean
            Get
                Return _selectedArticle IsNot Nothing
            End Get
        End Property

        Public Property Amount As Int32
            Get
                Return _amount
            End Get
            Set
                If _amount <> value Then
                    _amount = Value
                    OnPropertyChanged(NameOf(Amount))
                    ' PriceTotal has no backing field, so each input it depends on must announce
                    ' it. For example, Amount 3 with PriceBrutto 12.5 shows 37.5.
                    OnPropertyChanged(NameOf(PriceTotal))
                End If
            End Set
        End Property

        Public Property PriceBrutto As Single
            Get
                Return _priceBrutto
            End Get
            Set
                If _priceBrutto <> Value Then
                    _priceBrutto = Value
                    OnPropertyChanged(NameOf(PriceBrutto))
                    OnPropertyChanged(NameOf(PriceTotal))
                End If
            End Set
        End Property

        Public ReadOnly Property PriceTotal As Single
            Get
                Return _priceBrutto * _amount
            End Get
        End Property

        Public Property ValidFrom As Date
            Get
                Return _validFrom
            End Get
            Set
                If _validFrom <> Value Then
                    _validFrom = Value
                    OnPropertyChanged(NameOf(ValidFrom))
                End If
            End Set
        End Property

        Public Property ValidTo As Date?
            Get
                Return _validTo
            End Get
            Set
                ' Comparing Date? values with <> yields Nothing when either side is Nothing, which
                ' If treats as False, so a plain <> would miss changes to or from an empty date.
                If IsDifferent(_validTo, Value) Then
                    _validTo = Value
                    OnPropertyChanged(NameOf(ValidTo))
                End If
            End Set
        End Property

#End Region ' Public Properties

#Region "Constructor"

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            _contextFactory = contextFactory
        End Sub

#End Region ' Constructor

#Region "Data Methods"

        ' Load articles
        ''' <summary>
        ''' Getter of articles.
        ''' </summary>
        Private Function GetArticles() As List(Of FST_Vertragsartikel)
            ' The context lives only for this call, so ToList must materialize the results before
            ' Using disposes it.
            Using ctx As Entities = _contextFactory.Invoke()
                ' HINT: All objects from the context are NoTracking
                '       in this ViewModel
                ctx.SetAsReadOnly()
                ' An article is kept when GültigAb is on or before today and GültigBis is either
                ' empty or on or after today. An article whose GültigBis is yesterday is dropped.
                Dim today As Date = Date.Now.Date
                ' select all articles
                Return ctx.FST_VertragsartikelSet.Where(
                    Function(x) (x.GültigAb <= today) AndAlso
                                ((x.GültigBis Is Nothing) OrElse (x.GültigBis >= today))).ToList()
            End Using
        End Function

        ' Build contract item from input
        Public Function GetContractItem() As ContractItem
            ' No item can be built without an article, so callers must expect Nothing.
            If _selectedArticle Is Nothing Then
                Return Nothing
            End If
            ' Each call creates a new ItemUID, so calling twice gives two distinct items.
            ' PriceTotal is computed here the same way as the property.
            Return New ContractItem() With {
                .Amount = _amount,
                .ArticleColor = _selectedArticle.Farbe,
                .ArticleDefaultPrice = _selectedArticle.StandardBetragBrutto,
                .ArticleName = _selectedArticle.Bezeichnung,
                .ArticleUID = _selectedArticle.ArtikelUID,
                .BookingAccount = _selectedArticle.FibuKonto,
                .ItemUID = Guid.NewGuid(),
                .Price = _priceBrutto,
                .PriceTotal = _priceBrutto * _amount,
                .SalesAccount = _selectedArticle.Erlöskonto,
                .ValidFrom = _validFrom,
                .ValidTo = _validTo
            }
        End Function

#End Region ' Data Methods

#Region "Commands"

        ''' <summary>
        ''' Loads a lookup of currently valid articles to choose from.
        ''' </summary>
        Public Async Function LoadArticlesAsync() As Task
            Try
                Me.IsBusy = True
                ' GetArticles runs on a separate task so the query does not block the caller. The
                ' Articles assignment happens after Await resumes on the caller's context.
                Dim loadedArticles = Await Task.Factory.StartNew(AddressOf GetArticles)
                Me.Articles = loadedArticles
            Catch ex As Exception
                Throw ex
            Finally
                ' IsBusy is cleared whether the load succeeds or the exception is passed on to the
                ' caller.
                Me.IsBusy = False
            End Try
        End Function

#End Region ' Commands

    End Class
End Namespace
