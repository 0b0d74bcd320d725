Namespace TELDARA
    ''' <summary>
    ''' Gibt an, welche Art von Änderung an einem Wert ausgeführt wurde oder ausgeführt werden soll.
    ''' </summary>
    Public Enum ChangeType
        ''' <summary>
        ''' Gibt an, dass der Wert hinzugefügt wurde bzw. hinzugefügt werden soll.
        ''' </summary>
        Added

        ''' <summary>
        ''' Gibt an, dass der Wert entfernt wird bzw. entfernt werden soll.
        ''' </summary>
        Deleted

        ''' <summary>
        ''' Gibt an, dass der Wert geändert wurde bzw. geändert werden soll.
        ''' </summary>
        Changed

        ''' <summary>
        ''' Wie <see cref="Added"/>.
        ''' </summary>
        Add = Added

        ''' <summary>
        ''' Wie <see cref="Deleted"/>.
        ''' </summary>
        Remove = Deleted

        ''' <summary>
        ''' Wie <see cref="Changed"/>.
        ''' </summary>
        Update = Changed

        ''' <summary>
        ''' Wie <see cref="Changed"/>.
        ''' </summary>
        Edit = Changed
    End Enum
End Namespace
