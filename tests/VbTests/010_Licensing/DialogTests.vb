Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports FarPoint.Win.Spread
Imports Licensing
Imports Xunit

Namespace LicensingTests
    ''' <summary>010's dialogs as a host program opens them, in demo mode.</summary>
    Public Class DialogTests
        ''' <summary>
        ''' Searches the whole control tree, nested containers included, and Single throws unless
        ''' exactly one control carries the name, so a renamed or duplicated control fails the test
        ''' here.
        ''' </summary>
        Private Shared Function Find(form As Form, name As String) As Control
            Return form.Controls.Find(name, True).Single
        End Function

        Private Shared Function InsideTheWindow(form As Form, control As Control) As Boolean
            ' Bounds are in the parent's client coordinates, so they go to screen coordinates
            ' through the parent and then into the form's client coordinates; Contains is true
            ' only if the whole rectangle fits, not just its corner.
            Return form.ClientRectangle.Contains(form.RectangleToClient(control.Parent.RectangleToScreen(control.Bounds)))
        End Function

        <Fact>
        Public Sub TheProtectionInfoShrinksToItsVisibleRows()
            Dim saved As Protection = Protection.w
            ' The shared Protection.w is swapped for a fresh instance over empty in-memory
            ' settings while the form is open, and the Finally block puts the old one back so
            ' later tests see what they had.
            Protection.w = ProtectionTests.NewProtection(New ProtectionTests.Settings)
            Try
                Using form As New FProtectionInfo()
                    form.Show()
                    ' DoEvents lets the shown form handle its pending load and layout messages
                    ' before any size is read.
                    Application.DoEvents()
                    Dim spread = DirectCast(Find(form, "sprInfo"), FpSpread)
                    Dim sheet As SheetView = spread.ActiveSheet
                    Dim visible As Integer = Enumerable.Range(0, sheet.RowCount).Count(Function(r) sheet.Rows(r).Visible)

                    ' Each of the 17 rows that is hidden takes one row height off the maximum
                    ' height: with 12 visible rows of height 20, the form is MaximumSize.Height
                    ' minus 100.
                    Assert.Equal(form.MaximumSize.Height - (17 - visible) * CInt(sheet.Rows(0).Height), form.Height)
                    ' Only a lower bound: the grid must be at least tall enough for one row more
                    ' than the visible count.
                    Assert.InRange(spread.Height, (visible + 1) * CInt(sheet.Rows(0).Height), Integer.MaxValue)
                    Assert.True(InsideTheWindow(form, Find(form, "btnClose")))
                    form.Close()
                End Using
            Finally
                Protection.w = saved
            End Try
        End Sub

        <Fact>
        Public Sub TheCustomerDataFormTakesItsTimes()
            Using form As New FKundendaten()
                form.Von1 = New TimeSpan(7, 30, 0)
                form.Bis1 = New TimeSpan(12, 0, 0)
                form.Von2 = New TimeSpan(13, 15, 0)
                form.Bis2 = New TimeSpan(17, 45, 0)

                ' All four properties give back exactly the hours and minutes set above, the
                ' morning pair and the afternoon pair kept apart.
                Assert.Equal(New TimeSpan(7, 30, 0), form.Von1)
                Assert.Equal(New TimeSpan(12, 0, 0), form.Bis1)
                Assert.Equal(New TimeSpan(13, 15, 0), form.Von2)
                Assert.Equal(New TimeSpan(17, 45, 0), form.Bis2)
            End Using
        End Sub

        <Fact>
        Public Sub TheLicenceRefreshWindowKeepsItsButtonsInsideAndCloses()
            Dim target As String = Path.Combine(Path.GetTempPath(), "GLSysUse.liz")
            Dim window As New LizenzRefreshWindow("http://127.0.0.1:1/GLSysUse.liz", False, "127.0.0.1", 1000, target, target, False, False,
                                                  LizenzRefreshWindow.EExitIf.Never, "Tests", False, String.Empty)
            window.Show()
            Application.DoEvents()
            Dim exitButton As Control = Find(window, "btnExit")
            Assert.True(InsideTheWindow(window, Find(window, "btnStart")))
            Assert.True(InsideTheWindow(window, exitButton))

            ' The buttons are anchored to the bottom right: they follow a wider window.
            Dim right As Integer = window.ClientSize.Width - exitButton.Right
            window.Width += 100
            Application.DoEvents()
            Assert.Equal(right, window.ClientSize.Width - exitButton.Right)

            DirectCast(exitButton, Button).PerformClick()
            ' Exit closes the window, and a form closed after Show is disposed, so IsDisposed is
            ' already true right after the click.
            Assert.True(window.IsDisposed)
        End Sub
    End Class
End Namespace
