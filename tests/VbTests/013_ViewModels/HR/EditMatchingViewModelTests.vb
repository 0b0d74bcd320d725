Imports Models.Cashbook
Imports ViewModels.Cashbook
Imports Xunit

Namespace ViewModelsHR
    Public Class EditMatchingViewModelTests

        <Fact>
        Public Sub Edits_WriteIntoTheMatching_AndReportOnlyRealChanges()
            Dim matching As New Matching With {.Name = "Bar", .Factor = 1, .AccountCategoryId = Nothing}
            Dim reported As New List(Of Matching)
            ' The callback receives the matching each time an edit actually changes it.
            Dim editor As New EditMatchingViewModel(matching, Sub(m) reported.Add(m))

            ' Setting the current values again reports nothing, and Guid.Empty as a category
            ' counts the same as having no category.
            editor.Factor = 1
            editor.Name = "Bar"
            editor.CategoryId = Guid.Empty
            Assert.Empty(reported)

            Dim category = Guid.NewGuid
            editor.Factor = 0.5F
            editor.CategoryId = category
            ' Setting the same category a second time reports nothing, so the factor and the
            ' category give two reports in total.
            editor.CategoryId = category
            Assert.Equal(2, reported.Count)
            Assert.Same(matching, reported(0))
            Assert.Equal(0.5F, matching.Factor)
            Assert.Equal(category, matching.AccountCategoryId)

            ' Guid.Empty clears the stored category back to Nothing, and this counts as a change.
            editor.CategoryId = Guid.Empty
            Assert.False(matching.AccountCategoryId.HasValue)
            Assert.Equal(3, reported.Count)
        End Sub

    End Class
End Namespace
