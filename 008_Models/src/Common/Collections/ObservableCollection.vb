Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace Common.Collections

    ''' <summary>
    ''' Adds batch add and remove that raise a single Reset instead of one event per item.
    ''' </summary>
    Public Class ObservableCollection(Of T)

        Inherits System.Collections.ObjectModel.ObservableCollection(Of T)

    #Region "Members"
        ''' <summary>
        '''     Initializes a new instance of the <see cref="ObservableCollection(Of T)" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        '''     Initializes a new instance of the <see cref="ObservableCollection(Of T)" /> class.
        ''' </summary>
        ''' <param name="items">The items.</param>
        Public Sub New(items As IEnumerable(Of T))
            MyBase.New(items)
        End Sub

        ''' <summary>
        '''     Initializes a new instance of the <see cref="ObservableCollection(Of T)" /> class.
        ''' </summary>
        ''' <param name="items">The items.</param>
        Public Sub New(items As List(Of T))
            MyBase.New(items)
        End Sub
    #End Region

    #Region "Methods"

    #Region "Public"

        ''' <summary>
        '''     Removes the specified predicate.
        ''' </summary>
        ''' <param name="predicate">The predicate.</param>
        Public Overloads Sub RemoveAll(predicate As Func(Of T, Boolean))
            ' The Where is lazy, so the predicate runs again over Items for each element checked
            ' in the overload below.
            RemoveAll(Me.Items.Where(predicate))
        End Sub

        ''' <summary>
        '''     Removes the specified items in the collection.
        ''' </summary>
        ''' <param name="items">The items.</param>
        Public Overloads Sub RemoveAll(items As IEnumerable(Of T))
            If items IsNot Nothing Then
                ' The HashSet snapshot lets the loop remove from Items without breaking its own
                ' enumeration. Duplicates collapse, so every occurrence of a value is removed in
                ' one pass.
                Dim removed As HashSet(Of T) = New HashSet(Of T)(Me.Items)

                For Each i As T In removed.Where(Function(s) items.Contains(s))
                    ' Writing to Items directly skips the per-item change events.
                    Do While Me.Items.Remove(i)
                    Loop
                Next

                ' One Reset is raised even when nothing matched, along with PropertyChanged
                ' for Count and the indexer.
                OnPropertyChanged(New PropertyChangedEventArgs("Count"))
                OnPropertyChanged(New PropertyChangedEventArgs("Item[]"))
                OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
            End If
        End Sub

        ''' <summary>
        '''     Adds the specified items to the target collection.
        ''' </summary>
        ''' <param name="items">The items.</param>
        Public Sub AddRange(items As IEnumerable(Of T))
            ' Nothing is ignored and raises no event. An empty sequence still raises a Reset.
            If items IsNot Nothing Then
                For Each i As T In items
                    Me.Items.Add(i)
                Next

                OnPropertyChanged(New PropertyChangedEventArgs("Count"))
                OnPropertyChanged(New PropertyChangedEventArgs("Item[]"))
                OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
            End If
        End Sub

    #End Region

    #End Region

    End Class
End Namespace
