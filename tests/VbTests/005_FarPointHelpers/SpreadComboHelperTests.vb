Imports FarPointHelpers
Imports Xunit

Public Class SpreadComboHelperTests

    <Fact>
    Public Sub KeepsValueAndTextPairsInOrder()
        Dim combo As New SpreadComboHelper()
        combo.Add(New SpreadComboHelper.Element(10, "Zehn"))
        combo.Add(New SpreadComboHelper.Element(20, "Zwanzig"))

        ' Texts keep the order in which the elements were added.
        Assert.Equal({"Zehn", "Zwanzig"}, combo.DisplayTexts)
        Assert.Equal(1, combo.FindIndexOfInternalValue(20))
        ' The lookup matches the value together with its type, so a Long 20 does not find the
        ' Integer 20.
        Assert.Equal(-1, combo.FindIndexOfInternalValue(20L))
        Assert.Equal("Zwanzig", combo(1).DisplayText)
        ' An index past the end gives Nothing instead of throwing.
        Assert.Null(combo(2))
    End Sub
End Class
