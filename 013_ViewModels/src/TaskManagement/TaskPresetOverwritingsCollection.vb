' Keeps values keyed by member names of NewTaskData and assigns them onto a NewTaskData instance
' through reflection. Entries are set, removed or merged in from another collection, then
' ApplyOverwritings writes every entry onto the target.
Imports Models.Tasks

Namespace TaskManagement
Public Class TaskPresetOverwritingsCollection
    Private _overWritings As New Dictionary(Of String, Object)
    Public ReadOnly Property OverWritings As Dictionary(Of String, Object)
        Get
            Return _overWritings
        End Get
    End Property

    Public Sub Append(overwritings As TaskPresetOverwritingsCollection)
        If (Not overwritings Is Nothing) Then
            For Each preset As KeyValuePair(Of String, Object) In overwritings.OverWritings
                ' Entries already present here win; only keys missing here are copied.
                If (Not _overWritings.ContainsKey(preset.Key)) Then
                    _overWritings.Add(preset.Key, preset.Value)
                End If
            Next
        End If
    End Sub

    Public Sub Overwrite(presetProperty As String, value As Object)
        If (_overWritings.ContainsKey(presetProperty)) Then
            _overWritings(presetProperty) = value
        Else
            _overWritings.Add(presetProperty, value)
        End If
    End Sub

    Public Function Remove(presetProperty As String) As Boolean
        Return _overWritings.Remove(presetProperty)
    End Function

    Public Sub ApplyOverwritings(preset As NewTaskData)
        If (Not preset Is Nothing) Then
            Dim presetType = GetType(NewTaskData)
            For Each presetProperty As KeyValuePair(Of String, Object) In _overWritings
                ' A public property is tried first, then a public field; names matching neither
                ' are skipped silently, and a value of the wrong type makes SetValue throw.
                Dim propInfo = presetType.GetProperty(presetProperty.Key)
                If (Not propInfo Is Nothing) Then
                    propInfo.SetValue(preset, presetProperty.Value)
                Else
                    Dim fieldInfo = presetType.GetField(presetProperty.Key)
                    If (Not fieldInfo Is Nothing) Then
                        fieldInfo.SetValue(preset, presetProperty.Value)
                    End If
                End If
            Next
        End If
    End Sub
End Class
End Namespace
