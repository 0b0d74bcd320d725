' Loads an employee's and an employment's data into a cached payload and hands the result to
' ShowPayloadResults. The payload is rebuilt in full (employee, photo and all employee sections)
' only when the current EmploymentUID is not among the employments it already holds; otherwise the
' employee part is kept and only the employment sections are loaded again. SetEmploymentUIDAsync
' switches the employment and restores the old UID if loading fails. RefreshEmployeeFamilyMembers
' reloads and then reselects the family member by UID. Any exception during loading drops the
' cached payload, so the next load starts from scratch.
#Region " Imports "

Imports System.Collections.ObjectModel
Imports ExtensionMethods
Imports GL.Engine.ERQ
Imports Models.EmployeesAdministration
Imports Models.EmployeesAdministration.Employee
Imports Models.EmployeesAdministration.Employment
Imports Models.Translations

#End Region

Partial Public Class EmployeeAdministrationViewModel
    Inherits ViewModelBase




#Region "Refresh Data"

    Public Async Sub RefreshEmployeeFamilyMembers()

        ' Captured before the load so the same member can be selected again by UID. If nothing was
        ' selected, the nullable comparison below is never true and FamilyMember ends up Nothing,
        ' as it does when the member is gone.
        Dim familyMemberUID As Guid? = Me.FamilyMember?.FamilyMemberUID

        ' On a failed load the existing collection and selection stay as they were.
        If Not Await LoadData() Then
            Return
        End If

        ' A new collection instance replaces the old one instead of being refilled.
        FamilyMembers = New ObservableCollection(Of FamilyMember)(Me._payload.FamilyMembers)

        Me.FamilyMember =
            (From f As FamilyMember In Me._payload.FamilyMembers
             Where f.FamilyMemberUID = familyMemberUID
             Select f).FirstOrDefault()

    End Sub

#End Region


#Region "OperationButtons"
    Public Async Function SetEmploymentUIDAsync(employmentUID As Guid) As Task(Of Boolean)

        ' Same employment: nothing is reloaded and the call counts as a success.
        If Me.EmploymentUID = employmentUID Then
            Return True
        End If

        Dim previousEmploymentUID As Guid = Me.EmploymentUID
        ' Set before loading because LoadDataAsync reads Me.EmploymentUID to decide what to fetch.
        Me.EmploymentUID = employmentUID

        If Not Await LoadData() Then
            ' Restores the UID so it matches the data still on screen. The cached payload is
            ' Nothing after the failure, so the next load rebuilds everything.
            Me.EmploymentUID = previousEmploymentUID
            Return False
        End If

        ' Operation succedded
        Return True

    End Function
#End Region


#Region "Load Data"

    Private Async Function LoadData() As Task(Of Boolean)

        Dim lPayload As Payload

        lPayload = Await LoadDataAsync()

        If lPayload IsNot Nothing Then
            ShowPayloadResults(lPayload)
        End If

        ' True only when a payload was fully loaded; an exception leaves no payload.
        Return (lPayload IsNot Nothing)

    End Function

    ''' <summary>
    ''' Load Data Async - loading employment document ... contract.. etc
    ''' </summary>
    ''' <returns></returns>
    Private Async Function LoadDataAsync() As Task(Of Payload)

        Try

            ' Cache check, for example: the payload holds employments A and B. Switching from A to
            ' B takes the Else branch and keeps the employee data, while switching to C, or having
            ' no payload, rebuilds it.
            If Me._payload?.Employments?.FirstOrDefault(Function(x) x.EmploymentUID = Me.EmploymentUID) Is Nothing Then

                Me._payload = New Payload With {
                    .EmployeeChanged = True,
                    .EmploymentUID = Me.EmploymentUID,
                    .Employments = Me._employmentRepository.GetEmployments(Me.EmploymentUID).ToList()
                }

                ' Falls back to Guid.Empty when the requested employment is missing from the
                ' returned list, and that UID is then passed to the employee and photo
                ' repositories.
                Dim employeeUID As Guid = If((From i In Me._payload.Employments
                                              Where i.EmploymentUID = Me.EmploymentUID
                                              Select i).FirstOrDefault?.EmployeeUID, Guid.Empty)

                Me._payload.EmployeeUID = employeeUID
                Me._payload.Employee = Me._employeeRepository.GetEmployee(employeeUID)
                Me._payload.EmployeePhoto = Await Me._photoRepository.GetEmployeePhotos(employeeUID)

#Region "Employee"

                LoadDataEmployeeBaseData()

                LoadDataEmployeeReportRecord()

                LoadDataEmployeeAdresses()

                LoadDataEmployeeContacts()

                LoadDataEmployeeFamilyMembers()

                LoadDataEmployeeDegreeOfDisability()

                LoadDataEmployeeAttributesSkills()

                LoadDataEmployeeProperties()
#End Region

            Else

                ' Marks that this load reused the employee data instead of fetching it again.
                Me._payload.EmployeeChanged = False

                Me._payload.EmploymentUID = Me.EmploymentUID

            End If

            ' The employment sections run in both branches, so they always follow the current
            ' EmploymentUID.
            LoadDataEmploymentBaseData()

            LoadDataEmploymentAnualData()

            LoadDataEmploymentTaxData()

            LoadDataEmploymentContractData()

            LoadDataEmploymentContractDataWorkingShiftModel()
            LoadDataEmploymentContractDataDefaultWorkingTimeException()
            LoadDataEmploymentContractDataAssignedSettlementModel()
            LoadDataEmploymentContractDataDutyStroke()

        Catch ex As Exception

            ' Partial data is discarded whenever a repository call or a section loader throws.
            Me._payload = Nothing

        End Try

        ' After an exception this is Nothing, so the next load starts over.
        Return Me._payload

    End Function

#End Region


End Class


Partial Public Class EmployeeAdministrationViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' Names the data areas handled by the screen, from the view model itself through the employee
    ''' and employment sections.
    ''' </summary>
    Public Enum EmployeeAdministrationData

        ViewModel
        Employee
        EmployeePhoto
        EmployeeBaseData
        EmployeeReportRecord
        EmployeeAddresses
        EmployeeContacts
        EmployeeFamilyMembers
        EmployeeDegreesOfDisability
        EmployeeAttributesSkills
        Employment
        EmploymentBaseData
        EmploymentAnualData
        EmploymentTaxData
        EmploymentContractData
        EmploymentApplicability
        EmploymentDocumentsPreset

    End Enum

End Class
