' Plan holds one planned work entry for an employee on a given day, together with the names, short
' names, colors and ids of the employee, activity, business, department and workplace beside their
' UIDs. CreateWorktime turns a plan into a new Worktime booking: it copies identifiers, display
' fields and factors, and takes the planned hours, break and times as the starting worked values.
' ToString builds a display label from the employee name and the four short names.
Option Strict On
Option Explicit On

Imports HumanResourcesEnums

Namespace Employees

    Public Class Plan

        ''' <summary>
        ''' The empty constructor leaves Guids as Guid.Empty, numbers at zero and strings and
        ''' nullable dates as Nothing, so callers fill the properties through setters or an object
        ''' initializer.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Property PlanUID As Guid
        ''' <summary>
        ''' EventUID is nullable, unlike HappeningUID and ShiftUID, and CreateWorktime passes it on
        ''' unchanged, so a plan without an event gives a Worktime without one.
        ''' </summary>
        Public Property EventUID As Nullable(Of Guid)
        Public Property HappeningUID As Guid
        Public Property ShiftUID As Guid
        Public Property TimeTypeUID As Guid

        '----------------------------------------------------------------------------------
        'Mitarbeiter
        '----------------------------------------------------------------------------------
        Public Property EmploymentUID As Guid
        Public Property EmploymentName As String
        Public Property EmploymentId As Integer
        ''' <summary>
        ''' This status is not carried into a Worktime; CreateWorktime sets the Worktime's
        ''' EmploymentState from a different enum, ZeitenMitarbeiterAktion.leer.
        ''' </summary>
        Public Property EmploymentState As Beschäftigungsstatus
        Public Property EmploymentCategory As MitarbeiterKategorie
        Public Property EmploymentSortGroup As Integer
        Public Property EmploymentSortGroupName As String
        Public Property EmploymentPrefix As String

        '----------------------------------------------------------------------------------
        'Info Plan
        '----------------------------------------------------------------------------------
        Public Property Break As Double
        Public Property CostsFactor As Double
        Public Property Day As Date
        ''' <summary>
        ''' CreateWorktime copies Hours into both PlanHours and WorkedHours, so a fresh booking
        ''' starts with worked time equal to planned time.
        ''' </summary>
        Public Property Hours As Double
        Public Property Note As String
        Public Property PlanEnd As Nullable(Of Date)
        ''' <summary>
        ''' PlanStart must have a value before CreateWorktime is called, because converting an empty
        ''' Nullable(Of Date) to Date with CType throws InvalidOperationException, while PlanEnd may
        ''' stay Nothing and is copied as it is.
        ''' </summary>
        Public Property PlanStart As Nullable(Of Date)

        Public Property State As PlanStatus

        Public Property WageFactor As Double


        '----------------------------------------------------------------------------------
        'Aktivität
        '----------------------------------------------------------------------------------
        Public Property ActivityUID As Guid
        Public Property ActivityColor As Integer
        Public Property ActivityShortname As String
        Public Property ActivityName As String
        Public Property ActivityId As Integer

        '----------------------------------------------------------------------------------
        'Company
        '----------------------------------------------------------------------------------
        Public Property BusinessUID As Guid
        Public Property BusinessColor As Integer
        Public Property BusinessShortname As String
        Public Property BusinessName As String
        Public Property BusinessId As Integer

        '----------------------------------------------------------------------------------
        'Sbus (Abteilungen)
        '----------------------------------------------------------------------------------
        Public Property DepartmentUID As Guid
        Public Property DepartmentColor As Integer
        Public Property DepartmentShortname As String
        Public Property DepartmentName As String
        Public Property DepartmentId As Integer

        '----------------------------------------------------------------------------------
        'Tätigkeitsstätten
        '----------------------------------------------------------------------------------
        Public Property WorkplaceUID As Guid
        Public Property WorkplaceColor As Integer
        Public Property WorkplaceShortname As String
        Public Property WorkplaceName As String
        Public Property WorkplaceId As Integer

        ''' <summary>
        ''' Each call stamps CreatedAt with the local Date.Now, stores creatorUser as CreatedByUID
        ''' and draws a new TimeUID, so calling it twice on the same plan yields two distinct
        ''' Worktime records. Break fills both Break and PlanBreak, PlanStart and PlanEnd fill both
        ''' the plan and work times, and IsBreak and IsDeleted start False. Note, State and the
        ''' employee name, id, category and sort fields are not copied.
        ''' </summary>
        Public Function CreateWorktime(ByVal creatorUser As Guid) As Worktime
            Return New Worktime With {
                                        .ActivityColor = Me.ActivityColor,
                                        .ActivityShortname = Me.ActivityShortname,
                                        .ActivityUID = Me.ActivityUID,
                                        .ActivityName = Me.ActivityName,
                                        .Break = Me.Break,
                                        .BusinessColor = Me.BusinessColor,
                                        .BusinessShortname = Me.BusinessShortname,
                                        .BusinessUID = Me.BusinessUID,
                                        .BusinessName = Me.BusinessName,
                                        .CostsFactor = Me.CostsFactor,
                                        .CreatedAt = Date.Now,
                                        .CreatedByUID = creatorUser,
                                        .Day = Me.Day,
                                        .DepartmentColor = Me.DepartmentColor,
                                        .DepartmentShortname = Me.DepartmentShortname,
                                        .DepartmentUID = Me.DepartmentUID,
                                        .DepartmentName = Me.DepartmentName,
                                        .EmploymentState = ZeitenMitarbeiterAktion.leer,
                                        .EmploymentUID = Me.EmploymentUID,
                                        .EventUID = Me.EventUID,
                                        .HappeningUID = Me.HappeningUID,
                                        .IsBreak = False,
                                        .IsDeleted = False,
                                        .PlanBreak = Me.Break,
                                        .PlanEnd = Me.PlanEnd,
                                        .PlanHours = Me.Hours,
                                        .PlanStart = Me.PlanStart,
                                        .PlanUID = Me.PlanUID,
                                        .ShiftUID = Me.ShiftUID,
                                        .State = ZeitenStatusEinsatz.leer,
                                        .TimeTypeUID = Me.TimeTypeUID,
                                        .TimeUID = Guid.NewGuid(),
                                        .WageFactor = Me.WageFactor,
                                        .WorkedHours = Me.Hours,
                                        .WorkEnd = Me.PlanEnd,
                                        .WorkplaceColor = Me.WorkplaceColor,
                                        .WorkplaceShortname = Me.WorkplaceShortname,
                                        .WorkplaceName = Me.WorkplaceName,
                                        .WorkplaceUID = Me.WorkplaceUID,
                                        .WorkStart = CType(Me.PlanStart, Date)
                                    }
        End Function

        ''' <summary>
        ''' Get Display Text
        ''' </summary>
        ''' <returns>String</returns>
        Public Overrides Function ToString() As String
            ' For shortnames "B1", "D2", "W3" and "A4" and employee name "N" the label is
            ' "N[B1-D2-W3-A4]"; a property that is Nothing shows as an empty segment.
            Return String.Format("{0}[{1}-{2}-{3}-{4}]", Me.EmploymentName, Me.BusinessShortname, Me.DepartmentShortname, Me.WorkplaceShortname, Me.ActivityShortname)
        End Function

    End Class
End Namespace
