Imports Repositories.CustomerManagement
Imports ViewModels.CustomerManagement
Imports Xunit

Namespace DataTests
    ''' <summary>Customers and contacts: 013's view models over 012's repositories on MariaDB.</summary>
    Public Class CustomersTests
        <Fact>
        Public Sub BaseArticlesViewModelSavesANewArticleAndItsEdit()
            Dim viewModel As New EditBaseArticlesViewModel(New BaseArticlesRepository(Contexts.ContextFactory), New Rethrowing())
            viewModel.LoadBaseArticlesAsync().Wait()
            viewModel.CreateNewArticle()
            viewModel.ArticleName = "Wartungsvertrag"
            viewModel.SaveChangesAsync().Wait()
            Dim id = viewModel.SelectedArticle.ArticleUID
            Try
                Dim again As New EditBaseArticlesViewModel(New BaseArticlesRepository(Contexts.ContextFactory), New Rethrowing())
                again.LoadBaseArticlesAsync().Wait()
                again.SelectedArticle = again.Articles.Single(Function(a) a.ArticleUID = id)
                Assert.Equal("Wartungsvertrag", again.ArticleName)
                again.ArticleDongleCode = 4711
                Assert.True(again.HasUnsavedChanges)
                again.SaveChangesAsync().Wait()
                Assert.True(again.HasSavedChanges)
                Assert.False(again.HasUnsavedChanges)
                Assert.Equal(4711, New BaseArticlesRepository(Contexts.ContextFactory).GetArticle(id).DongleUserCode)
            Finally
                RemoveRows(Function(c) c.BasisartikelSet, Function(x) x.BasisArtikelUID = id)
            End Try
        End Sub
    End Class
End Namespace
