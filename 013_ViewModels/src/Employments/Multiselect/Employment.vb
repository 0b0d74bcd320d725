' Holds one employment's employee, factory and department display data as a plain row, with a
' selection flag whose changes are announced through an event.
Namespace Employments.Multiselect
Public Class Employment


    ''' <summary>
    ''' Passes the row itself, so one handler can serve many rows.
    ''' </summary>
    Public Event IsSelectedChanged(ByVal sender As Employment)

    Property Category As Global.HumanResourcesEnums.MitarbeiterKategorie
    Property EmploymentUID As Guid
    Property EmployeeName As String
    Property EmployeeShortName As String
    Property EmployeeFoto As Byte()
    Property Gender As Boolean
    Property EmployeePostcode As String
    Property EmployeeCity As String
    Property EmployeeStreet As String
    Property FactoryName As String
    Property FactoryColor As Integer
    Property FactoryShortname As String
    Property DepartmentName As String
    Property DepartmentColor As Integer
    Property DepartmentShortname As String

    Private _isSelected As Boolean
    Property IsSelected As Boolean
        Set(value As Boolean)
            ' Raising only on an actual change means assigning the current value again notifies no
            ' one.
            If _isSelected <> value Then
                _isSelected = value
                RaiseEvent IsSelectedChanged(Me)
            End If
        End Set
        Get
            Return _isSelected
        End Get
    End Property

End Class
End Namespace
