' Defines attribute markers for rights properties, data classes for default role assignments and
' stored employment rights, and a checkbox-style wrapper that sets one Boolean property on a
' rights object by reflection. SelectableSubright writes to Right only when Checked actually
' changes, then raises PropertyChanged with itself as both sender and argument.
Namespace EmploymentRights

    Public Class Subright
        Inherits Attribute

        Public ReadOnly Property ParentRight As String


        ''' <summary>
        ''' Keeps the parent right name exactly as passed, with no check that such a right exists.
        ''' </summary>
        Public Sub New(parentRightName As String)
            _ParentRight = parentRightName
        End Sub

    End Class

    Public Class IsPreviewRight
        Inherits Attribute

    End Class

End Namespace

Namespace EmploymentRights

    Public Class DefaultAssignment

        Public Property Id As Guid

        Public Property RoleId As Guid

        Public Property EmploymentCategory As HumanResourcesEnums.MitarbeiterKategorie?

        Public Property BusinessId As Guid

        Public Property BusinessColor As Integer

        Public Property BusinessName As String

        Public Property CompanyId As Guid

        Public Property CompanyColor As Integer

        Public Property CompanyName As String

        Public Property DepartmentId As Guid

        Public Property DepartmentColor As Integer

        Public Property DepartmentName As String

        Public Property EmploymentGroupId As Guid?

        Public Property EmploymentGroupName As String

    End Class

    Public Class EmploymentRight

        Public Property Id As Guid

        Public Property EmploymentId As Guid?

        Public Property RoleId As Guid?

        Public Property Type As HumanResourcesEnums.MitarbeiterrechteTypen

        Public Property Value As String

    End Class

    Public Class SelectableSubright

        Public Property PropertyName As String

        Public Property Name As String

        Public Event PropertyChanged(sender As Object, right As SelectableSubright)

        Public Property Right As Object

        Private _checked As Boolean

        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(ByVal value As Boolean)
                ' Setting the current value again does nothing, so there is no reflection write
                ' and no event.
                If Not Equals(_checked, value) Then
                    _checked = value
                    ' The write happens before the event, so handlers already see Right updated.
                    SetSubright(Right, PropertyName, value)

                    RaiseEvent PropertyChanged(Me, Me)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Looks up the public property named subrightName on the runtime type of rights; a Nothing
        ''' object or an unknown name is silently ignored.
        ''' </summary>
        Private Shared Sub SetSubright(rights As Object, subrightName As String, value As Boolean)
            If rights IsNot Nothing Then
                Dim propInfo = rights.[GetType]().GetProperty(subrightName)
                If propInfo IsNot Nothing Then

                    ' The property must be a writable Boolean, otherwise SetValue throws.
                    propInfo.SetValue(rights, value)
                End If
            End If
        End Sub
    End Class

End Namespace
