Imports DatabaseCommands.Meetings
Imports Lorvator.DataModels.HumanResources
Imports Xunit

Namespace DatabaseCommands
    ''' <summary>
    ''' 002's meeting copy on the suite's MariaDB, as QuickCreateMeetingViewModel runs it: copy
    ''' the tops of one meeting to another, then save them.
    ''' </summary>
    Public Class CopyMeetingDataCommandTests
        <Fact>
        Public Sub CopiedTopsPointToTheirParentsNewKeysAtEveryDepth()
            Dim source = Guid.NewGuid()
            Dim target = Guid.NewGuid()
            Dim rest = Guid.NewGuid().ToString().Substring(8)
            ' The grandchild's key sorts before its parent's, so the source rows come grandchild first.
            Dim root As New TerminTops With {.TerminTopUID = Guid.NewGuid(), .TerminUID = source, .Titel = "Wurzel"}
            Dim child As New TerminTops With {.TerminTopUID = Guid.Parse("ffffffff" & rest), .TerminUID = source, .Titel = "Kind", .ParentTopUID = root.TerminTopUID}
            Dim grandchild As New TerminTops With {.TerminTopUID = Guid.Parse("00000000" & rest), .TerminUID = source, .Titel = "Enkel", .ParentTopUID = child.TerminTopUID}
            EntityCommandsTests.Store(grandchild, child, root)
            Dim executor = New CopyMeetingDataCommand(AddressOf EntityCommandsTests.NewContext).GetCopyMeetingDataExecutor()

            executor.CopyTopsAsync(source, target).Wait()
            executor.SaveDataAsync(False, True).Wait()

            Using context = EntityCommandsTests.NewContext()
                Dim copies = context.TerminTopsSet.Where(Function(t) t.TerminUID = target).ToList().ToDictionary(Function(t) t.Titel)
                Assert.Null(copies("Wurzel").ParentTopUID)
                Assert.Equal(copies("Wurzel").TerminTopUID, copies("Kind").ParentTopUID)
                Assert.Equal(copies("Kind").TerminTopUID, copies("Enkel").ParentTopUID)
                Assert.DoesNotContain(copies.Values, Function(t) t.TerminTopUID = child.TerminTopUID)
            End Using
        End Sub
    End Class
End Namespace
