Imports DatabaseCommands.Documents.Commands
Imports DatabaseCommands.Employees
Imports DatabaseCommands.Grouping
Imports DatabaseCommands.Plans
Imports DatabaseCommands.Rooms
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Xunit

Namespace DatabaseCommands
    ''' <summary>
    ''' 002's commands that read through 009's Entities and 012's repositories on the suite's
    ''' MariaDB; each test stores its own rows under new ids.
    ''' </summary>
    Public Class EntityCommandsTests
        ''' <summary>
        ''' Each call opens a new Entities context on the suite's connection string, and the caller
        ''' disposes it. Commands get this method as a delegate, so every command opens its own
        ''' contexts, and so does CopyMeetingDataCommandTests.
        ''' </summary>
        Friend Shared Function NewContext() As Entities
            Return New Entities(DataModelsHumanResources.EntitiesTests.ConnectionString())
        End Function

        ''' <summary>
        ''' Marks every row Added in one context and inserts them all with one SaveChanges. Rows are
        ''' only inserted, never updated or removed afterwards, so each needs a fresh key.
        ''' </summary>
        Friend Shared Sub Store(ParamArray rows As Object())
            Using context = NewContext()
                For Each row In rows
                    context.Entry(row).State = Data.Entity.EntityState.Added
                Next
                context.SaveChanges()
            End Using
        End Sub

        ''' <summary>The program hands in the client's local base folder paths.</summary>
        Friend Class LocalPaths
            Implements ViewModels.Common.Commands.IGetLocalBaseFolderPathCommand
            ''' <summary>
            ''' Keyed by the base folder's Nummer, not its UID. GetLocalPath returns Nothing for a
            ''' number that isn't in the map, because TryGetValue leaves path at Nothing.
            ''' </summary>
            Public Paths As New Dictionary(Of Integer, String)
            Public Function GetLocalPath(baseFolderId As Integer) As String Implements ViewModels.Common.Commands.IGetLocalBaseFolderPathCommand.GetLocalPath
                Dim path As String = Nothing
                Paths.TryGetValue(baseFolderId, path)
                Return path
            End Function
        End Class

        <Fact>
        Public Sub BaseFoldersOfAFunctionWithAnExistingLocalPath()
            ' The lower bound of 100000 keeps number − 2 positive. The exclusive upper bound of
            ' Integer.MaxValue keeps number itself in range. A random number makes a clash with
            ' folders stored by other runs unlikely.
            Dim number = New Random().Next(100000, Integer.MaxValue)
            Dim assigned As New Basisordner With {.BasisordnerUID = Guid.NewGuid(), .Nummer = number, .Bezeichnung = "Personalakten", .Standardwert = "P:\"}
            Dim other As New Basisordner With {.BasisordnerUID = Guid.NewGuid(), .Nummer = number - 1, .Bezeichnung = "Vorlagen", .Standardwert = "V:\"}
            Dim missing As New Basisordner With {.BasisordnerUID = Guid.NewGuid(), .Nummer = number - 2, .Bezeichnung = "Archiv", .Standardwert = "A:\"}
            ' Both assigned and missing are assigned to Personalakte, while other has no
            ' assignment at all.
            Store(assigned, other, missing,
                  New BasisordnerStandardZuweisungen With {.ZuweisungUID = Guid.NewGuid(), .BasisordnerUID = assigned.BasisordnerUID, .Funktion = BasisordnerFunktionen.Personalakte},
                  New BasisordnerStandardZuweisungen With {.ZuweisungUID = Guid.NewGuid(), .BasisordnerUID = missing.BasisordnerUID, .Funktion = BasisordnerFunktionen.Personalakte})
            Dim paths As New LocalPaths
            paths.Paths(number) = IO.Path.GetTempPath()
            paths.Paths(number - 1) = IO.Path.GetTempPath()
            ' This is a subfolder named by a new GUID under the temp path, so it does not exist.
            ' The two paths above point at the existing temp folder.
            paths.Paths(number - 2) = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())
            Dim command As New GetBaseFolderCommand(AddressOf NewContext, paths)

            ' Only this test's three folders have numbers within 2 of number. Single then expects
            ' one of them: other has no assignment, and missing's local path does not exist, so
            ' only assigned is left.
            Dim folder = command.GetBaseFolders(BasisordnerFunktionen.Personalakte).Single(Function(f) Math.Abs(f.Number - number) <= 2)
            Assert.Equal(assigned.BasisordnerUID, folder.BaseFolderUID)
            Assert.Equal(IO.Path.GetTempPath(), folder.LocalPath)
            ' By name, Archiv (missing) sorts before Vorlagen (other). This gives False for the
            ' absent path and True for the existing one.
            Assert.Equal({False, True}, command.GetBaseFolders({missing.BasisordnerUID, other.BasisordnerUID}, True).OrderBy(Function(f) f.Name).Select(Function(f) f.LocalPathAvailable))
            ' The folder whose local path doesn't exist is expected to come back as Nothing.
            Assert.Null(command.GetBaseFolder(missing.BasisordnerUID))
        End Sub

        Private Shared Function Target(business As Guid, name As String, sort As Integer) As Sollbedarfe
            ' Monday needs 2 staff from 8:00 to 16:00, the day before a holiday needs 5, and a
            ' holiday needs 1. The test reads these amounts back.
            Return New Sollbedarfe With {.SollbedarfUID = Guid.NewGuid(), .BetriebUID = business, .Bezeichnung = name, .Sort = sort,
                                         .Mo = 1, .MoMitarbeiter = 2, .MoVon = New TimeSpan(8, 0, 0), .MoBis = New TimeSpan(16, 0, 0),
                                         .VorFeiertagen = 1, .VorFeiertagMitarbeiter = 5,
                                         .AnFeiertagen = 1, .AnFeiertagenMitarbeiter = 1}
        End Function

        <Fact>
        Public Sub TargetsOfADayBeforeAHolidayWithinTheirSalesRange()
            Dim business = Guid.NewGuid()
            Dim workplace = Guid.NewGuid()
            Dim monday = New Date(2031, 6, 2)
            Dim plain = Target(business, "Kasse", 1)
            Dim inRange = Target(business, "Theke", 2)
            ' The forecast stored below plans 1500. That lies inside 1000–2000 for Theke and
            ' outside 2000–3000 for Lager.
            inRange.VonUmsatzAbhängig = True : inRange.AbUmsatz = 1000 : inRange.BisUmsatz = 2000
            Dim outOfRange = Target(business, "Lager", 3)
            outOfRange.VonUmsatzAbhängig = True : outOfRange.AbUmsatz = 2000 : outOfRange.BisUmsatz = 3000
            Dim expired = Target(business, "Alt", 4)
            ' The target's validity ends the day before the tested day.
            expired.GültigBis = monday.AddDays(-1)
            Dim holiday As New FST_Feiertage With {.FeiertagUID = Guid.NewGuid(), .Datum = monday.AddDays(1), .Bezeichnung = "Feiertag"}
            Store(plain, inRange, outOfRange, expired, holiday,
                  New FST_FeiertageZuordnungen With {.FeiertagUID = holiday.FeiertagUID, .BetriebUID = business, .Aktiv = True},
                  New FST_Arbeitsplätze With {.ArbeitsplatzUID = workplace, .BetriebUID = business, .AbteilungUID = Guid.NewGuid()},
                  New UmsatzVorcasts With {.UmsatzVorcastUID = Guid.NewGuid(), .ArbeitsplatzUID = workplace, .Datum = monday, .Geplant = 1500})
            Dim command As New GetTargetAllocationCommand(AddressOf NewContext)

            ' The holiday is the next day, so both remaining targets take the 5 of a day before a
            ' holiday. The 10 o'clock time of day does not stop that. Lager drops out on its sales
            ' range and Alt on its expiry.
            Dim day = command.GetTargetAllocation(business, monday.AddHours(10))
            Assert.Equal({"Kasse", "Theke"}, day.Select(Function(t) t.Name))
            Assert.All(day, Sub(t) Assert.Equal(5, t.Amount))
            ' No forecast is stored for the holiday itself, and exactly one target comes back,
            ' with the holiday amount of 1.
            Dim holidayTargets = command.GetTargetAllocation(business, monday.AddDays(1))
            Assert.Equal({1}, holidayTargets.Select(Function(t) t.Amount))
            ' A week later the next day is no holiday, so the plain Monday values come back: 2
            ' staff starting at 8:00.
            Dim nextMonday = command.GetTargetAllocation(business, monday.AddDays(7))
            Assert.Equal(New TimeSpan(8, 0, 0), nextMonday.Single().StartTime)
            Assert.Equal(2, nextMonday.Single().Amount)
        End Sub

        <Fact>
        Public Sub ReservationLinkNamesOfTheGivenIds()
            Dim customer As New Kunden With {.KundeUID = Guid.NewGuid(), .Bezeichnung = "Stadtwerke"}
            Dim meeting As New Termine With {.TerminUID = Guid.NewGuid(), .Titel = "Jahresplanung", .Von = #2031-01-10#, .Bis = #2031-01-10#}
            Store(customer, meeting)

            ' The contact id is new and matches no row. No event id is set.
            Dim names = New ResolveReservationLinkNamesCommand(AddressOf NewContext).GetLinkNames(
                New Models.Rooms.RoomReservationPresets With {.CustomerId = customer.KundeUID, .MeetingId = meeting.TerminUID, .ContactId = Guid.NewGuid()})
            Assert.Equal("Stadtwerke", names.CustomerName)
            Assert.Equal("Jahresplanung", names.MeetingName)
            Assert.Null(names.ContactName)
            Assert.Null(names.EventName)
        End Sub

        <Fact>
        Public Sub EmploymentWithItsEmployee()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Lea", .Name = "Brandt", .Rufname = "Lea"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .Status = 2}
            Store(employee, employment)

            Dim command As ViewModels.Employees.IGetEmploymentCommand = New GetEmploymentCommand(AddressOf NewContext)
            Assert.Equal("Brandt", command.GetEmployment(employment.BeschäftigungUID).EmployeeLastName)
            ' An unknown employment id gives Nothing.
            Assert.Null(command.GetEmployment(Guid.NewGuid()))
        End Sub

        <Fact>
        Public Sub TaskContextsForGroupingComeWithTheirParents()
            Dim parent As New TaskKontexte With {.KontextUID = Guid.NewGuid(), .Bezeichnung = "Vertrieb"}
            Dim child As New TaskKontexte With {.KontextUID = Guid.NewGuid(), .Bezeichnung = "Messen", .ParentKontextUID = parent.KontextUID}
            Store(parent, child)

            Dim adapter = New GroupingDataAdapterFactory(AddressOf NewContext).GetTaskContextGroupingDataAdapter()
            ' Guid.Empty is passed next to the child. The result is expected to hold Keiner for
            ' it, plus the child and its parent. That order also happens to be alphabetical.
            Dim contexts = adapter.GetTaskContextsWithParents({child.KontextUID, Guid.Empty})
            Assert.Equal({"Keiner", "Messen", "Vertrieb"}, contexts.Select(Function(c) c.Name))
        End Sub
    End Class
End Namespace
