Imports System.IO
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Settlements
Imports TimeRange = Models.Settlements.TimeRange
Imports Models.TaskManagement
Imports Xunit

Namespace ModelsTests
    Public Class ModelsJobsTests

        <Fact>
        Public Sub DateSpanAndTimeRangeOverlapAndCut()
            Dim span As New DateSpan(#2024-03-04 08:00#, #2024-03-04 16:00#)
            ' The DateSpan overload returns True for 15:00–18:00, which only partly lies inside
            ' 08:00–16:00, so it accepts an overlap, not only full containment.
            Assert.True(span.Contains(New DateSpan(#2024-03-04 15:00#, #2024-03-04 18:00#)))
            ' The two-date overload returns False for 16:00–18:00, which only touches the end of
            ' the span at 16:00.
            Assert.False(span.Contains(#2024-03-04 16:00#, #2024-03-04 18:00#))
            Assert.True(span.Contains(#2024-03-04 12:00#))
            ' Equality compares the bounds: a separate instance with the same start and end is
            ' equal.
            Assert.Equal(New DateSpan(#2024-03-04 08:00#, #2024-03-04 16:00#), span)

            ' The end 06:00 lies before the start 22:00 on the same date, so TimeRange moves the
            ' end to the next day. The result is 22:00 on the 4th to 06:00 on the 5th, 8 hours.
            Dim night As New TimeRange(#2024-03-04 22:00#, #2024-03-04 06:00#)
            Assert.Equal(#2024-03-05 06:00#, night.End)
            Assert.Equal(8.0, night.Hours)
            ' Cutting 20:00–02:00 out of the night 22:00–06:00 removes its front part and leaves
            ' one piece, starting at 02:00 on the 5th.
            Assert.Equal(#2024-03-05 02:00#, night.GetCuttedRanges(New TimeRange(#2024-03-04 20:00#, #2024-03-05 02:00#)).Single().Start)
            ' Cutting 10:00–12:00 out of the middle of 08:00–16:00 splits it into 08:00–10:00 and
            ' 12:00–16:00, returned in time order.
            Dim pieces = New TimeRange(#2024-03-04 08:00#, #2024-03-04 16:00#).GetCuttedRanges(New TimeRange(#2024-03-04 10:00#, #2024-03-04 12:00#))
            Assert.Equal({#2024-03-04 08:00#, #2024-03-04 12:00#}, pieces.Select(Function(p) p.Start))
            Assert.Equal({#2024-03-04 10:00#, #2024-03-04 16:00#}, pieces.Select(Function(p) p.End))
        End Sub

        <Fact>
        Public Sub BookingDateFollowsTheDayChangeOfTheBusiness()
            Dim tenPm = New TimeSpan(22, 0, 0)
            ' With Vorlauf and a day change at 22:00, 23:00 on the 4th is booked to the 5th, and
            ' the result is the bare date with no time.
            Assert.Equal(#2024-03-05#, Models.Utils.GetCorrectedBookingDate(#2024-03-04 23:00#, #2024-03-04 23:00#, tenPm, Tageswechseltypen.Vorlauf))
            ' 21:00 is before the 22:00 change, so the first date comes back unchanged, time of
            ' day included.
            Assert.Equal(#2024-03-04 21:00#, Models.Utils.GetCorrectedBookingDate(#2024-03-04 21:00#, #2024-03-04 21:00#, tenPm, Tageswechseltypen.Vorlauf))
            ' With Nachlauf and a change at 06:00, 03:00 on the 4th still belongs to the 3rd.
            Assert.Equal(#2024-03-03#, Models.Utils.GetCorrectedBookingDate(#2024-03-04 03:00#, #2024-03-04 03:00#, New TimeSpan(6, 0, 0), Tageswechseltypen.Nachlauf))
        End Sub

        <Fact>
        Public Sub SmartSortOrdersByTheFirstFieldThenByTheNext()
            Dim sort As New SmartSort()
            Dim name As New SortField(SortFields.Name, SortOrders.Ascending)
            sort.AddField(name)
            sort.AddField(New SortField(SortFields.Priority, SortOrders.Descending))
            ' Name was added first, and moving it down makes Priority the primary key and Name the
            ' secondary key.
            sort.MoveFieldDown(name)
            Dim tasks = {New TaskData() With {.Name = "b", .Priority = TaskPrioritäten.Hoch},
                         New TaskData() With {.Name = "a", .Priority = TaskPrioritäten.Niedrig},
                         New TaskData() With {.Name = "a", .Priority = TaskPrioritäten.Hoch}}

            Dim sorted = sort.GetSorted(tasks).ToList()

            ' By descending priority the two Hoch tasks come before the Niedrig one. Between the
            ' Hoch tasks, ascending name puts "a" before "b", which gives a, b, a.
            Assert.Equal({"a", "b", "a"}, sorted.Select(Function(t) t.Name))
            Assert.Equal(New TaskPrioritäten() {TaskPrioritäten.Hoch, TaskPrioritäten.Hoch, TaskPrioritäten.Niedrig}, sorted.Select(Function(t) t.Priority).ToArray())
        End Sub

        <Fact>
        Public Sub NameValuePairListsEveryEnumValueWithItsName()
            ' With only a name function, CreateList returns one pair per SortOrders value in
            ' declaration order, each named by the function.
            Dim all = NameValuePair(Of SortOrders).CreateList(Function(v) "Sort " & v.ToString())
            Assert.Equal({"Sort Ascending", "Sort Descending"}, all.Select(Function(p) p.Name))
            Assert.Equal(New SortOrders() {SortOrders.Ascending, SortOrders.Descending}, all.Select(Function(p) p.Value).ToArray())

            ' The second argument lists values to leave out, so only Descending remains.
            Dim rest = NameValuePair(Of SortOrders).CreateList(Function(v) v.ToString(), {SortOrders.Ascending})
            Assert.Equal(New SortOrders() {SortOrders.Descending}, rest.Select(Function(p) p.Value).ToArray())
            ' With a sort key, pairs are ordered by it. Ascending is named "z" and Descending "a",
            ' so Descending comes first.
            Dim byName = NameValuePair(Of SortOrders).CreateList(Function(v) If(v = SortOrders.Ascending, "z", "a"), Function(p) p.Name)
            Assert.Equal(New SortOrders() {SortOrders.Descending, SortOrders.Ascending}, byName.Select(Function(p) p.Value).ToArray())
        End Sub

        <Fact>
        Public Sub DefaultExportParameterIsLohnUndGehaltAndKeepsItsEncodingByName()
            Dim firm = Guid.NewGuid()
            ' The default parameter is the LohnUndGehalt subtype and carries the firm id passed
            ' in.
            Dim parameter = ExportParameter.GetDefaultExportParameter(firm)

            Assert.IsType(Of ExportParameterLohnUndGehalt)(parameter)
            Assert.Equal(firm, parameter.FirmUID)
            Assert.Equal(ExportParameter.ExportFormatEnum.LohnUndGehalt, parameter.ExportFormat)
            ' GetChar turns the delimiter choice plus the free "other" character into the actual
            ' separator, ';' for the defaults.
            Assert.Equal(";"c, ExportParameter.GetChar(parameter.FieldDelimiter, parameter.OtherFieldDelimiter))
            Assert.Equal("us-ascii", parameter.DataFileEncodingWebName)
            ' The encoding is held by web name, and DataFileEncoding is resolved from it:
            ' "us-ascii" by default, and UTF-8 once the name is changed.
            parameter.DataFileEncodingWebName = "utf-8"
            Assert.Equal(Text.Encoding.UTF8.WebName, parameter.DataFileEncoding.WebName)
            ' An unknown name does not throw; DataFileEncoding falls back to Encoding.Unicode.
            parameter.DataFileEncodingWebName = "no-such-encoding"
            Assert.Equal(Text.Encoding.Unicode, parameter.DataFileEncoding)
        End Sub

        <Fact>
        Public Sub LohnUndGehaltExportWritesEachEmployeeOnItsOwnRow()
            ' The test never creates OutputFolder, so Export must create it before writing the
            ' file.
            Dim parameter = DirectCast(ExportParameter.GetDefaultExportParameter(Guid.NewGuid()), ExportParameterLohnUndGehalt)
            parameter.OutputFolder = Path.Combine(Path.GetTempPath(), "loge-" & Guid.NewGuid().ToString("N"))
            ' The file name is built from these values: client 7, year 2024 and month 3 give
            ' LoGe_7_2024_03.txt, with the month padded to two digits.
            parameter.ClientNumber = "7" : parameter.Year = 2024 : parameter.Month = 3
            Dim batch = Guid.NewGuid()
            Dim settlements = {New Settlement With {.BatchId = batch, .EmploymentId = Guid.NewGuid(), .EmployeeId = 11},
                               New Settlement With {.BatchId = batch, .EmploymentId = Guid.NewGuid(), .EmployeeId = 12}}
            ' Each result shares its settlement's BatchId and EmploymentId, so every settlement
            ' gets one wage value.
            Dim results = settlements.Select(Function(s) New ModelResult With {.BatchId = batch, .EmploymentId = s.EmploymentId, .ModelWageTypeKey = 100, .Value = 8.5D}).ToList()
            Try
                parameter.Export(settlements, results, Nothing)
                ' The first line is skipped as a header. Each following row starts with the
                ' employee number, one row per settlement in input order.
                Dim rows = File.ReadAllLines(Path.Combine(parameter.OutputFolder, "LoGe_7_2024_03.txt")).Skip(1)
                Assert.Equal({"11", "12"}, rows.Select(Function(r) r.Split(";"c)(0)))
            Finally
                Directory.Delete(parameter.OutputFolder, True)
            End Try
        End Sub

        <Fact>
        Public Sub SettlementModelCountsOnlyItsWindowOnValidDays()
            ' The model is valid on Monday and Tuesday only, and its window 22:00–06:00 crosses
            ' midnight. 2024-03-04 is a Monday.
            Dim night As New SettlementModel() With {.Mo = True, .Tu = True, .IntervalStart = New TimeSpan(22, 0, 0), .IntervalEnd = New TimeSpan(6, 0, 0),
                                                   .SummaryThresholdMinimum = 1D}
            Dim noHolidays = New Date() {}

            ' The request 20:00–02:00 is clipped to the window, which leaves the single piece
            ' 22:00–02:00.
            Dim ranges = night.GetValidTimeRanges(#2024-03-04 20:00#, #2024-03-05 02:00#, noHolidays, noHolidays)
            Assert.Equal(1, ranges.Count)
            Assert.Equal(#2024-03-04 22:00#, ranges(0).Start)
            Assert.Equal(#2024-03-05 02:00#, ranges(0).End)
            ' Listing 2024-03-04 in the first date list removes the Monday, so no range is
            ' returned.
            Assert.Empty(night.GetValidTimeRanges(#2024-03-04 20:00#, #2024-03-05 02:00#, {#2024-03-04#}, noHolidays))
            ' 2024-03-06 is a Wednesday, a day the model does not mark, so the timespan is outside
            ' the model.
            Assert.False(night.IsTimespanInModel(#2024-03-06 20:00#, #2024-03-07 02:00#, noHolidays, noHolidays))
            ' SummaryThresholdMinimum 1 is inclusive: 1 passes and 0.5 fails.
            Assert.True(night.IsValueInThreshold(1D))
            Assert.False(night.IsValueInThreshold(0.5D))

            Dim group = Guid.NewGuid()
            night.SurchargeGroupId = group
            Assert.True(night.IsSameDependencyGroup(New SettlementModel() With {.SurchargeGroupId = group}))
            ' Two models that never set SurchargeGroupId are not treated as the same dependency
            ' group.
            Assert.False(New SettlementModel().IsSameDependencyGroup(New SettlementModel()))
        End Sub

        <Fact>
        Public Sub LocalDirectoryScansTheTreeUpToTheDepthLimit()
            ' The tree built here is root/a/a1/a11 and root/b, with one file in a.
            Dim root = Path.Combine(Path.GetTempPath(), "models-tree-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Path.Combine(root, "a", "a1", "a11"))
            Directory.CreateDirectory(Path.Combine(root, "b"))
            Dim filePath = Path.Combine(root, "a", "report.2024.pdf")
            File.WriteAllText(filePath, "x")
            Try
                Dim tree = Models.Documents.IO.LocalDirectory.Create(root)
                Assert.True(tree.Exists)
                Assert.Equal({"a", "b"}, tree.Subdirectories.Select(Function(d) d.Name).OrderBy(Function(n) n))
                ' The query reaches the whole tree: a, a1, a11 and b give 4, while the root itself
                ' has DepthLevel 0.
                Assert.Equal(4, tree.QueryDirectories(Function(d) d.DepthLevel > 0).Count())

                ' A depth limit of 0 loads the root's direct subdirectories but none below them.
                Dim limited = Models.Documents.IO.LocalDirectory.Create(root, True, 0)
                Assert.All(limited.Subdirectories, Sub(d) Assert.Empty(d.Subdirectories))
                ' A missing path yields an object with Exists False instead of an exception.
                Assert.False(Models.Documents.IO.LocalDirectory.Create(Path.Combine(root, "missing")).Exists)

                ' GetExtension keeps only the part after the last dot and drops the dot, so
                ' "report.2024.pdf" gives "pdf". Found is True because the file exists at
                ' filePath.
                Dim found As New Models.Documents.IO.LocalFile("report", "report.2024.pdf", Models.Documents.IO.LocalFile.GetExtension("report.2024.pdf"), filePath, Nothing)
                Assert.True(found.Found)
                Assert.Equal("pdf", found.Extension)
            Finally
                Directory.Delete(root, True)
            End Try
        End Sub

        <Fact>
        Public Sub ClonedTaskHoldsItsMarkerVisibilityAndRoadmapPlace()
            Dim task As New ListTask With {.Name = "Plakate", .Marker = TaskMarkierungen.RoteFahne, .ShowInMyDay = TaskInMyDayAnzeigen.Anzeigen,
                .VisibilityState = TaskAnzeigeStatus.Ausgeblendet, .ParentDeleted = True,
                .ChapterId = Guid.NewGuid(), .ChapterName = "Kapitel", .GoalId = Guid.NewGuid(), .GoalName = "Ziel"}

            ' Clone returns a ListTask that keeps the marker, My-Day setting, visibility,
            ' ParentDeleted flag and roadmap names and ids of the original.
            Dim copy = DirectCast(task.Clone(), ListTask)

            Assert.Equal(TaskMarkierungen.RoteFahne, copy.Marker)
            Assert.Equal(TaskInMyDayAnzeigen.Anzeigen, copy.ShowInMyDay)
            Assert.Equal(TaskAnzeigeStatus.Ausgeblendet, copy.VisibilityState)
            Assert.True(copy.ParentDeleted)
            Assert.Equal({"Plakate", "Kapitel", "Ziel"}, {copy.Name, copy.ChapterName, copy.GoalName})
            Assert.Equal({task.ChapterId, task.GoalId}, {copy.ChapterId, copy.GoalId})
        End Sub

        <Fact>
        Public Sub EventCrossesTheDataContractSerializerWithItsValues()
            Dim sent As New Models.Events.[Event] With {.EventUID = Guid.NewGuid(), .Name = "Sommerfest", .EventStart = #2024-07-06#, .EventStartTime = New TimeSpan(18, 0, 0)}
            Dim serializer As New Runtime.Serialization.DataContractSerializer(GetType(Models.Events.[Event]))
            Using stream As New MemoryStream()
                serializer.WriteObject(stream, sent)
                ' The write leaves the stream at its end, so the position must be reset or
                ' ReadObject would find nothing to read.
                stream.Position = 0
                Dim received = DirectCast(serializer.ReadObject(stream), Models.Events.[Event])
                Assert.Equal(sent.EventUID, received.EventUID)
                Assert.Equal("Sommerfest", received.Name)
                ' StartTime joins EventStart and EventStartTime after the round trip: 2024-07-06
                ' plus 18:00 gives 2024-07-06 18:00.
                Assert.Equal(#2024-07-06 18:00#, received.StartTime)
            End Using
        End Sub

    End Class
End Namespace
