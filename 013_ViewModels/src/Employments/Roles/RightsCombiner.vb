' Merges several rights objects of one type into one by OR-ing their public Boolean properties, so
' a right is granted in the result if any input grants it. Combine reads each property across all
' inputs through GetListPropertyValues, then writes the outcomes into a new instance.
' CombineTeamdeskRights runs this on the top-level TeamdeskRights and then on each nested rights
' group, because the reflection pass only handles Boolean properties.
Imports System.Reflection
Imports Models.EmploymentRights

Namespace Employments.Roles
    Public Class RightsCombiner
        Public Shared Function Combine(Of RightType)(rights As IEnumerable(Of RightType)) As RightType
            Dim rightsType = GetType(RightType)
            ' Requires a public parameterless constructor; any Boolean values the constructor sets
            ' are overwritten below.
            Dim resultRights As RightType = Activator.CreateInstance(Of RightType)()
            Dim boolType = GetType(Boolean)

            Dim properties = rightsType _
                .GetProperties() _
                .Where(Function(s) s.PropertyType = boolType)

            Dim verifiedProperties As New Dictionary(Of PropertyInfo, Object)

            For Each p In properties
                ' Example: if three inputs hold False, True and False for a property, the list
                ' contains True and the result gets True; with no inputs at all, every property
                ' ends up False.
                Dim isGranted = GetListPropertyValues(Of Boolean)(rights, p).Contains(True)
                verifiedProperties.Add(p, isGranted)
            Next

            For Each verifiedProperty In verifiedProperties
                verifiedProperty.Key.SetValue(resultRights, verifiedProperty.Value)
            Next

            Return resultRights
        End Function

        Private Shared Function GetListPropertyValues(Of T)(list As IEnumerable(Of Object), propertyInfo As PropertyInfo) As IEnumerable(Of T)
            Dim results As New List(Of T)
            For Each item In list
                results.Add(propertyInfo.GetValue(item))
            Next

            Return results
        End Function

        Public Shared Function CombineTeamdeskRights(rights As IEnumerable(Of TeamdeskRights)) As TeamdeskRights
            Dim result = RightsCombiner.Combine(rights)

            result.Teams = RightsCombiner.Combine(rights.Select(Function(s) s.Teams))
            result.Projects = RightsCombiner.Combine(rights.Select(Function(s) s.Projects))
            result.Sprints = RightsCombiner.Combine(rights.Select(Function(s) s.Sprints))
            result.Meetings = RightsCombiner.Combine(rights.Select(Function(s) s.Meetings))
            result.Me = RightsCombiner.Combine(rights.Select(Function(s) s.Me))
            result.Administration = RightsCombiner.Combine(rights.Select(Function(s) s.Administration))

            Return result
        End Function
    End Class
End Namespace
