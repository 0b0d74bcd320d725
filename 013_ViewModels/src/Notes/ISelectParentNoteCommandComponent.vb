Namespace Notes

''' <summary>
''' Implementers provide an ISelectParentNoteCommand through this single method.
''' </summary>
Public Interface ISelectParentNoteCommandComponent

    ''' <summary>
    ''' The interface leaves open whether each call returns a new instance.
    ''' </summary>
    Function GetSelectParentNoteCommand() As ISelectParentNoteCommand

End Interface

End Namespace
