Namespace TELDARA
    ''' <summary>
    ''' Daten zum Ereignis ItemChanged eines <see cref="IObserver(Of T)"/>.
    ''' <typeparam name="T">Der Typ der überwachten Werte.</typeparam>
    ''' </summary>
    Public Class ItemChangedEventArgs(Of T)
        Inherits EventArgs

        Public Sub New(changeType As ChangeType, item As T, isExternal As Boolean)
            Me.ChangeType = changeType
            Me.Item = item
            Me.Items = {item}
            Me.IsExternal = isExternal
        End Sub

        ''' <summary>
        ''' Die Art der Änderung.
        ''' </summary>
        Public ReadOnly Property ChangeType As ChangeType

        ''' <summary>
        ''' Der geänderte Wert.
        ''' </summary>
        Public ReadOnly Property Item As T

        ''' <summary>
        ''' Die geänderten Werte.
        ''' </summary>
        Public ReadOnly Property Items As IEnumerable(Of T)

        ''' <summary>
        ''' Gibt an, ob die Änderung von außerhalb kam.
        ''' </summary>
        Public ReadOnly Property IsExternal As Boolean
    End Class
End Namespace
