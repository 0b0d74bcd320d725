' Turns scheduler resources into comparable string keys and flattened snapshots. Per-type provider
' structures build each resource's own key and its parent's key from its Guids, so a Workplace's
' parent key equals its Department's key and a Department's equals its Business's.
' ResourceIdsBase.SetKeys stores those keys, and Resource.CreateResource copies them along with
' name, color and type.
Imports Models.SchedulerPlanningResources.Ids

Namespace SchedulerPlanningResources
    ''' <summary>
    ''' Immutable snapshot of an IResource: values are read once in CreateResource, so later edits
    ''' to the source are not reflected, while SourceObject keeps the original.
    ''' </summary>
    Public Class Resource
        Implements IResource

        Public ReadOnly Property Id As ResourceKey Implements IResourceIds.Id
        Public ReadOnly Property ParentId As ResourceKey? Implements IResourceIds.ParentId
        Public ReadOnly Property Name As String Implements IResource.Name
        Public ReadOnly Property Color As Integer Implements IResource.Color
        Public ReadOnly Property Type As ResourceType Implements IResource.Type
        Public ReadOnly Property SourceObject As IResource

        Public Shared Function CreateResource(resource As IResource) As Resource
            Return New Resource(resource.Id, resource.ParentId, resource.Name, resource.Color, resource.Type, resource)
        End Function

        Public Shared Function CreateIResource(resource As IResource) As IResource
            Return CreateResource(resource)
        End Function

        Public Sub New(id As ResourceKey, parentId As ResourceKey?, name As String, color As Integer, type As ResourceType, sourceObject As IResource)
            Me.Id = id
            Me.ParentId = parentId
            Me.Name = name
            Me.Color = color
            Me.Type = type
            Me.SourceObject = sourceObject
        End Sub
    End Class

    Namespace Ids
        Public Structure Business_Id_BusinessId
            Implements IResourceIdProvider(Of Business)
            Public Function GetId(resource As Business) As ResourceKey Implements IResourceIdProvider(Of Business).GetId
                Return New ResourceKey(resource.BusinessId)
            End Function
        End Structure

        ''' <summary>
        ''' A Business is a root: it returns Nothing, which SetKeys turns into ResourceKey.Empty, so
        ''' its ParentId holds Empty rather than Nothing.
        ''' </summary>
        Public Structure Business_Parent_Null
            Implements IResourceParentIdProvider(Of Business)
            Public Function GetParentId(resource As Business) As ResourceKey? Implements IResourceParentIdProvider(Of Business).GetParentId
                Return Nothing
            End Function
        End Structure

        Public Structure Department_Id_BusinessIdDepartmentId
            Implements IResourceIdProvider(Of Department)
            Public Function GetId(resource As Department) As ResourceKey Implements IResourceIdProvider(Of Department).GetId
                Return New ResourceKey(resource.BusinessId, resource.DepartmentId)
            End Function
        End Structure

        ''' <summary>
        ''' Built from the same BusinessId as Business_Id_BusinessId, so a department's parent key
        ''' matches its business's Id.
        ''' </summary>
        Public Structure Department_Parent_BusinessId
            Implements IResourceParentIdProvider(Of Department)
            Public Function GetParentId(resource As Department) As ResourceKey? Implements IResourceParentIdProvider(Of Department).GetParentId
                Return New ResourceKey(resource.BusinessId)
            End Function
        End Structure

        Public Structure Workplace_Id_BusinessIdDepartmentIdWorkplaceId
            Implements IResourceIdProvider(Of Workplace)
            Public Function GetId(resource As Workplace) As ResourceKey Implements IResourceIdProvider(Of Workplace).GetId
                ' Example: Guids B, D and W give the key text B-D-W, with each part in
                ' Guid.ToString form.
                Return New ResourceKey(resource.BusinessId, resource.DepartmentId, resource.WorkplaceId)
            End Function
        End Structure

        ''' <summary>
        ''' Matches the Department's Id key, since both join BusinessId and DepartmentId in the same
        ''' order.
        ''' </summary>
        Public Structure Workplace_Parent_BusinessIdDepartmentId
            Implements IResourceParentIdProvider(Of Workplace)
            Public Function GetParentId(resource As Workplace) As ResourceKey? Implements IResourceParentIdProvider(Of Workplace).GetParentId
                Return New ResourceKey(resource.BusinessId, resource.DepartmentId)
            End Function
        End Structure
    End Namespace

    ''' <summary>
    ''' Value-type key identified by one joined string; structure equality compares fields, so two
    ''' keys are equal when their strings are.
    ''' </summary>
    Public Structure ResourceKey
        ''' <summary>
        ''' Default value, whose _Key is Nothing; Empty returns it and IsEmpty compares against it.
        ''' </summary>
        Private Shared _empty As ResourceKey = Nothing
        Private _Key As String

        Public Sub New(ParamArray keyValues As Object())
            If keyValues Is Nothing OrElse keyValues.Count = 0 Then
                _Key = String.Empty
            End If
            Dim keyBuilder As Text.StringBuilder = New Text.StringBuilder()
            ' Joins each value's ToString with "-" between neighbors and none trailing; zero
            ' values give an empty string, which differs from Nothing.
            For i As Integer = 0 To keyValues.Length - 1 Step 1
                Dim value As Object = keyValues(i)
                keyBuilder.Append(value.ToString())
                If i < keyValues.Length - 1 Then keyBuilder.Append("-")
            Next
            _Key = keyBuilder.ToString()
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return _Key
            End Get
        End Property

        Public Function IsEmpty() As Boolean
            ' Shared Object.Equals boxes both values and compares their fields, so this is true
            ' only when _Key is Nothing.
            Return Equals(Me, _empty)
        End Function

        Public Shared ReadOnly Property Empty As ResourceKey
            Get
                Return _empty
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Base for resource classes that hold their own keys; TResource is the concrete class, whose
    ''' factory supplies the key providers.
    ''' </summary>
    Public MustInherit Class ResourceIdsBase(Of TResource)
        Implements IResourceIds

        Private _idKey As ResourceKey = ResourceKey.Empty
        Private _parentIdKey As ResourceKey = ResourceKey.Empty

        Public ReadOnly Property Id As ResourceKey Implements IResourceIds.Id
            Get
                Return _idKey
            End Get
        End Property

        ''' <summary>
        ''' Backed by a non-nullable field, so this never returns Nothing; a missing parent shows as
        ''' Empty.
        ''' </summary>
        Public ReadOnly Property ParentId As ResourceKey? Implements IResourceIds.ParentId
            Get
                Return _parentIdKey
            End Get
        End Property

        Public Sub SetKeys(resourceIdFactory As Ids.IResourceIdFactory(Of TResource), resource As TResource)
            ' A missing factory or resource leaves the current keys untouched.
            If resourceIdFactory Is Nothing OrElse resource Is Nothing Then Exit Sub

            ' If the factory yields no provider, the key falls back to Empty instead of failing.
            _idKey = If(resourceIdFactory.GetIdProvider()?.GetId(resource), ResourceKey.Empty)
            _parentIdKey = If(resourceIdFactory.GetParentIdProvider()?.GetParentId(resource), ResourceKey.Empty)
        End Sub
    End Class
End Namespace
