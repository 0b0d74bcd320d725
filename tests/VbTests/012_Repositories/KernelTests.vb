Imports Lorvator.DataModels.HumanResources
Imports Models.Roadmaps.Chapters
Imports Repositories
Imports Repositories.DCS
Imports Xunit

Namespace RepositoriesTests
    ''' <summary>
    ''' The bindings 012's Kernel makes and the component systems it hands out; no database is
    ''' opened, the repositories only take the context factory.
    ''' </summary>
    Public Class KernelTests
        Private Shared Function NewKernel() As Kernel
            Return New Kernel(New DataComponentContextFactory(Function() New Entities("name=Unused"), Nothing))
        End Function

        <Fact>
        Public Sub MarkedRepositoriesAreBoundToTheirInterfaces()
            Dim kernel = NewKernel()
            ' DataComponentBindings maps each marked repository interface to the class bound to
            ' it.
            Assert.Equal(GetType(Common.StatesRepository), kernel.DataComponentBindings(GetType(Models.Common.IStatesRepository)))
            Assert.Equal(GetType(Remindings.RemindingsRepository), kernel.DataComponentBindings(GetType(Models.Remindings.IRemindingsRepository)))
            Assert.Equal(GetType(MeetingManagement.MeetingsRepository), kernel.DataComponentBindings(GetType(Models.MeetingManagement.IMeetingsRepository)))
        End Sub

        <Fact>
        Public Sub ComponentSystemGetsFreshRepositoriesOfItsComponents()
            Dim kernel = NewKernel()
            ' Two calls to Get resolve the component system interface twice and give systems whose
            ' repositories are separate instances.
            Dim first = kernel.Get(Of IChaptersDataComponentSystem)()
            Dim second = kernel.Get(Of IChaptersDataComponentSystem)()
            Assert.IsType(Of Common.StatesRepository)(first.States)
            ' Each property of the system holds the matching repository class: States a
            ' StatesRepository, Chapters a ChaptersRepository.
            Assert.IsType(Of Repositories.Roadmaps.Chapters.ChaptersRepository)(first.Chapters)
            Assert.NotSame(first.States, second.States)
            ' The data component interface has no binding of its own: Get returns Nothing for it.
            Assert.Null(kernel.Get(Of IChaptersDataComponent)())
        End Sub
    End Class
End Namespace
