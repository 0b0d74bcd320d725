' Wraps one BasisordnerFunktionen value with a display name and a selection flag, and raises
' IsSelectedChanged only when IsSelected really changes.
Imports HumanResourcesEnums

Namespace Documents.EditBaseFolders

  Public Class BaseFolderFunctionAssignment


    Public Event IsSelectedChanged(sender As BaseFolderFunctionAssignment)

    Public Property [Function] As BasisordnerFunktionen

    Public Property Name As String

    Private _isSelected As Boolean
    ''' <summary>
    ''' Gibt an ob die Funktion ausgewählt ist
    ''' </summary>
    Public Property IsSelected As Boolean
      Get
        Return _isSelected
      End Get
      Set(value As Boolean)
        ' Assigning the current value again raises nothing, so repeated assignments cause no extra
        ' events.
        If _isSelected <> value Then
          _isSelected = value

          RaiseEvent IsSelectedChanged(Me)
        End If
      End Set
    End Property


  End Class

End Namespace
