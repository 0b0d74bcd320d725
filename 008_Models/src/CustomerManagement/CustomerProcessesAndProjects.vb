' Plain data objects for a customer's processes, projects and project partners. The process and
' project classes each have a CopyFrom routine that overwrites the current instance member by
' member from another instance of the same class. Because the copy happens in place, any code
' already holding a reference to the target sees the new values without swapping objects.
' CustomerProject also holds data from related records alongside its own: customer, category,
' group, state, default task and task counts. The partner class holds data only.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports HumanResourcesEnums

Namespace CustomerManagement

    ''' <summary>
    ''' One customer process with its totals, position counts and payment date, used as a row-like
    ''' record for a customer.
    ''' </summary>
    Public Class CustomerProcess

#Region "Eigenschaften"

        Public Property CustomerUID As Guid
        Public Property Day As Date
        Public Property OpenPositions As Integer
        ''' <summary>
        ''' Nullable, so a process can exist with no payment date at all; CopyFrom carries the empty
        ''' state over as it is.
        ''' </summary>
        Public Property PaidAt As Nullable(Of Date)
        Public Property ProcessUID As Guid
        Public Property StateIcon As Byte()
        Public Property Title As String
        Public Property TotalDiscount As Decimal
        Public Property TotalPositions As Integer
        Public Property TotalPrice As Decimal
        Public Property Type As HumanResourcesEnums.Vorgangstypen

#End Region

        'Procedure CopyFrom CustomerProcess
        '******************************************************************************
        ' 
        ' Copy the details from another CustomerProcess object into this instance
        ' 
        '******************************************************************************
        Public Sub CopyFrom(ByVal process As CustomerProcess)
            ' The argument must not be Nothing: there is no guard here, so reading the first
            ' member raises a NullReferenceException. StateIcon is not assigned below, so the
            ' target keeps whatever icon it already had.
            With process
                Me.CustomerUID = .CustomerUID
                Me.Day = .Day
                Me.OpenPositions = .OpenPositions
                Me.PaidAt = .PaidAt
                Me.ProcessUID = .ProcessUID
                Me.Title = .Title
                Me.TotalDiscount = .TotalDiscount
                Me.TotalPositions = .TotalPositions
                Me.TotalPrice = .TotalPrice
                Me.Type = .Type
            End With
        End Sub

    End Class

    ''' <summary>
    ''' One customer project, with data from the related customer, category, group, state and
    ''' default-task records flattened into single properties.
    ''' </summary>
    Public Class CustomerProject

#Region "Eigenschaften"

        Public Property ProjectUID As Guid
        Public Property Budget As Single
        Public Property Color As Integer
        Public Property Costs As Single
        Public Property Description As String
        Public Property Duration As Single
        Public Property IsDeleted As Boolean
        Public Property Name As String
        Public Property PlannedDuration As Single
        Public Property Priority As KundenprojektPrioritäten
        ''' <summary>
        ''' Unlike ProjectStart, the end date may be absent, so it is Nullable.
        ''' </summary>
        Public Property ProjectEnd As Nullable(Of Date)
        Public Property ProjectStart As Date
        Public Property ShortName As String
        Public Property SortId As Integer
        Public Property Visibility As Sichtbarkeitslevel

        ''' <summary>
        ''' These customer members copy data from the owning customer. Only the address reference is
        ''' optional.
        ''' </summary>
        Public Property CustomerUID As Guid
        Public Property CustomerAddressUID As Nullable(Of Guid)
        Public Property CustomerName As String

        ''' <summary>
        ''' Each related record below is optional through a Nullable UID. Its Color and SortId
        ''' members are plain Integers, which read as 0 when never set.
        ''' </summary>
        Public Property CategoryUID As Nullable(Of Guid)
        Public Property CategoryColor As Integer
        Public Property CategoryName As String
        Public Property CategoryShortName As String
        Public Property CategorySortId As Integer

        Public Property DefaultParentTaskUID As Nullable(Of Guid)
        Public Property DefaultParentTaskName As String
        Public Property DefaultTasksProjectUID As Nullable(Of Guid)
        Public Property DefaultTasksProjectName As String

        Public Property GroupUID As Nullable(Of Guid)
        Public Property GroupColor As Integer
        Public Property GroupName As String
        Public Property GroupShortName As String
        Public Property GroupSortId As Integer

        ''' <summary>
        ''' StateIcon is a byte array that holds the state's image data as it is.
        ''' </summary>
        Public Property StateUID As Nullable(Of Guid)
        Public Property StateColor As Integer
        Public Property StateIcon As Byte()
        Public Property StateName As String
        Public Property StateShortName As String
        Public Property StateSortId As Integer

        Public Property TypeUID As Nullable(Of Guid)

        Public Property DefaultDocumentFolder As String
        ''' <summary>
        ''' Task counters are stored values. Nothing in this class keeps Tasks equal to OpenTasks
        ''' plus ClosedTasks.
        ''' </summary>
        Public Property ClosedTasks As Integer
        Public Property OpenTasks As Integer
        Public Property Tasks As Integer
        Public Property TasksWithDeadline As Integer

#End Region

        'Procedure CopyFrom CustomerProject
        '******************************************************************************
        ' 
        ' Copy the details from another CustomerProject object into this instance
        ' 
        '******************************************************************************
        Public Sub CopyFrom(ByVal project As CustomerProject)
            ' Passing Nothing leaves every member of this instance unchanged, unlike
            ' CustomerProcess.CopyFrom, which would throw.
            If project Is Nothing Then Exit Sub
            With project
                ' Assignments run in alphabetical order. Each one is independent, so the order has
                ' no effect on the result.
                Me.Budget = .Budget
                Me.CategoryColor = .CategoryColor
                Me.CategoryName = .CategoryName
                Me.CategoryShortName = .CategoryShortName
                Me.CategoryUID = .CategoryUID
                Me.ClosedTasks = .ClosedTasks
                Me.Color = .Color
                Me.Costs = .Costs
                Me.CustomerAddressUID = .CustomerAddressUID
                Me.CustomerName = .CustomerName
                Me.CustomerUID = .CustomerUID
                Me.DefaultParentTaskName = .DefaultParentTaskName
                Me.DefaultParentTaskUID = .DefaultParentTaskUID
                Me.DefaultTasksProjectName = .DefaultTasksProjectName
                Me.DefaultTasksProjectUID = .DefaultTasksProjectUID
                Me.Description = .Description
                Me.Duration = .Duration
                Me.GroupColor = .GroupColor
                Me.GroupName = .GroupName
                Me.GroupShortName = .GroupShortName
                Me.GroupUID = .GroupUID
                Me.IsDeleted = .IsDeleted
                Me.Name = .Name
                Me.OpenTasks = .OpenTasks
                Me.Priority = .Priority
                Me.ProjectEnd = .ProjectEnd
                Me.ProjectStart = .ProjectStart
                Me.ProjectUID = .ProjectUID
                Me.ShortName = .ShortName
                Me.SortId = .SortId
                Me.StateColor = .StateColor
                ' Arrays are reference types, so after this both objects share the same byte
                ' array. Changing its bytes through one object changes them for the other.
                Me.StateIcon = .StateIcon
                Me.StateName = .StateName
                Me.StateShortName = .StateShortName
                Me.StateUID = .StateUID
                Me.Tasks = .Tasks
                Me.TasksWithDeadline = .TasksWithDeadline
                Me.TypeUID = .TypeUID
                Me.Visibility = .Visibility
            End With
        End Sub

    End Class

    ''' <summary>
    ''' Links a partner and contact person to a project, with a role text and sort position. It has
    ''' no copy routine.
    ''' </summary>
    Public Class CustomerProjectPartner

        Public Property PartnerUID As Guid
        Public Property ProjectUID As Guid
        Public Property ContactPersonUID As Guid
        ''' <summary>
        ''' The brackets are needed because Function is a reserved word in Visual Basic.
        ''' </summary>
        Public Property [Function] As String
        Public Property Name As String
        Public Property SortId As Integer

    End Class

End Namespace
