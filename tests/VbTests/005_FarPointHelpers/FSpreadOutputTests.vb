Imports System.IO
Imports FarPoint.Win.Spread
Imports FarPointHelpers
Imports Xunit

Public Class FSpreadOutputTests

    <Fact>
    Public Sub InitFillsThePlaceholdersAndClosingPutsThemBack()
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(1, 1, spread)
        ' Three placeholders around the literal "/r". Init replaces them, and closing the dialog
        ' restores this text.
        Const Template = "%Titel%/r%Zeitraum% %Tagesdatum%"
        sheet.PrintInfo.Header = Template
        Dim day As New Date(2024, 3, 5)

        Using dialog As New FSpreadOutput(Path.GetTempPath())
            ' Init fills %Titel% from the title, %Zeitraum% from the period text, and %Tagesdatum%
            ' from the date in its short date format.
            dialog.Init(spread, -1, sheet, "Lohnliste", day, "März 2024")
            Assert.Equal("Lohnliste/rMärz 2024 " & day.ToShortDateString(), sheet.PrintInfo.Header)
            Assert.Equal("Lohnliste", dialog.Title)
            dialog.Show()
            ' Closing the dialog puts the template back into the header. That is checked after the
            ' Using block, so the sheet can be printed again with fresh values.
            dialog.Close()
        End Using

        Assert.Equal(Template, sheet.PrintInfo.Header)
    End Sub

    <Fact>
    Public Sub InitPutsTheNoteIntoTheHeader()
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(1, 1, spread)
        sheet.PrintInfo.Header = "%Name%"

        Using dialog As New FSpreadOutput(Path.GetTempPath())
            ' The optional last argument fills %Name%.
            dialog.Init(spread, -1, sheet, "Lohnliste", New Date(2024, 3, 5), "März 2024", "Filiale Nord")
            Assert.Equal("Filiale Nord", sheet.PrintInfo.Header)
        End Using
    End Sub

    <Fact>
    Public Sub ExportWritesTheSheetToTheFileNamedInTheDialog()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(1, 2, spread)
        sheet.ColumnHeader.Cells(0, 0).Value = "Name"
        sheet.Cells(0, 0).Value = "Meier"
        sheet.Cells(0, 1).Value = 12.5

        ' The folder passed here is where the export is written, as the file read at the end
        ' shows.
        Using dialog As New FSpreadOutput(folder)
            dialog.Init(spread, 0, sheet, "Liste")
            dialog.Export = True
            dialog.Show()
            ' The text in this box becomes the file's base name, and the export adds ".XLS".
            dialog.Controls.Find("txtName", True)(0).Text = "Lohn"
            ' The question whether to open the saved file is answered by closing it.
            Dim answer As New Windows.Forms.Timer With {.Interval = 300}
            AddHandler answer.Tick, Sub()
                                        ' Closes every open form except the dialog. The list is
                                        ' copied first, because closing forms changes OpenForms
                                        ' while it is being walked.
                                        For Each form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Where(Function(f) f IsNot dialog).ToList()
                                            form.Close()
                                        Next
                                    End Sub
            answer.Start()
            CType(dialog.Controls.Find("btnExcelExport", True)(0), Windows.Forms.Button).PerformClick()
            ' Stopped at once, so the timer cannot close forms after the export has returned.
            answer.Stop()
        End Using

        ' The export is text in which every cell value sits between tags, header and data alike.
        ' The number is written with a dot.
        Dim saved = File.ReadAllText(Path.Combine(folder, "Lohn.XLS"))
        Assert.Contains(">Name<", saved)
        Assert.Contains(">Meier<", saved)
        Assert.Contains(">12.5<", saved)
    End Sub
End Class
