' -------------------------------------------------------------------------
' Class to use in combination with FarPoint cells.
'
' Example: fill a SpreadComboHelper with a list of descriptions for a FP
'          combo cell and save an extra object (e.g. an ID) along with each.
' -------------------------------------------------------------------------

Public Class SpreadComboHelper
    Inherits CollectionBase

    ''' <summary>
    ''' Caller-owned. Nothing in this class reads or writes it.
    ''' </summary>
    Public Tag As Object

#Region " Sub class Element "
    ''' <summary> Create a new element
    ''' </summary>
    Public Class Element
        Public InternalValue As Object
        Public DisplayText As String

        Public Sub New(ByVal oInternalValue As Object, ByVal strDisplayText As String)
            Try
                InternalValue = oInternalValue
                DisplayText = strDisplayText

            Catch ex As Exception

            End Try
        End Sub

    End Class

#End Region

#Region " Collection Methods "
    Public Overridable Function Add(ByVal Element As SpreadComboHelper.Element) As Integer
        Try
            Return List.Add(Element)

        Catch ex As Exception
            ' -1 reports that the element was not added.
            Return -1 'when catch, say not succeeded

        End Try
    End Function

    Default Public Overridable Property Item(ByVal Index As Integer) As Element
        Get
            Try
                ' An index out of range returns Nothing instead of throwing. A failed set
                ' leaves the list unchanged and raises nothing.
                Return CType(List.Item(Index), Element)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal Value As Element)
            Try
                List.Item(Index) = Value
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary> Returns the list of texts to be displayed
    ''' </summary>
    Public ReadOnly Property DisplayTexts As String()
        Get
            Try
                ' An empty list gives Nothing, not an empty array, so callers must check for
                ' Nothing.
                If Me.Count > 0 Then
                    Dim texts(Me.Count - 1) As String
                    Dim i As Integer
                    ' The array follows list order, so text i belongs to Item(i).
                    For Each el As Element In List
                        texts(i) = el.DisplayText
                        i = i + 1
                    Next
                    Return texts
                End If
                Return Nothing
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Public Function IndexOf(ByVal value As SpreadComboHelper.Element) As Integer
        Try
            Return List.IndexOf(value)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Function FindIndexOfInternalValue(ByVal InternalValue As Object) As Integer
        Try
            For Each el As SpreadComboHelper.Element In List
                ' Matching uses the stored value's Equals, so a boxed Integer 5 finds an
                ' Integer 5 but not a Long 5, and the first match wins. An element whose
                ' InternalValue is Nothing is skipped.
                If el.InternalValue IsNot Nothing AndAlso el.InternalValue.Equals(InternalValue) Then
                    Return IndexOf(el)
                End If
            Next

        Catch ex As Exception

        End Try
        Return -1
    End Function

#End Region

End Class
