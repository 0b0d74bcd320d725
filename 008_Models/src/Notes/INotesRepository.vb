Imports HumanResourcesEnums

Namespace Notes
''' <summary>
''' There are three GetNotes overloads. The first filters by employment, link target and an optional
''' day. The second filters by link target alone, for any employment. The third filters by
''' employment over the MyDay start and end dates. The states filter defaults to Nothing.
''' </summary>
Public Interface INotesRepository

    ''' <summary>
    ''' add note to context
    ''' </summary>
    Sub Add(note As Note)

    ''' <summary>
    ''' remove the note from context
    ''' </summary>
    Sub Delete(note As Note)

    ''' <summary>
    ''' mark as changed
    ''' </summary>
    Sub MarkAsChanged(note As Note)

    ''' <summary>
    ''' discard unsaved changes
    ''' </summary>
    Sub ClearChanges()


    ''' <summary>
    ''' save changes
    ''' </summary>
    Sub SaveChanges()


    ''' <summary>
    ''' get a single note
    ''' </summary>
    Function GetNote(id As Guid) As Note


    ''' <summary>
    ''' get notes
    ''' </summary>
    Function GetNotes(employmentUID As Guid, linkType As NotizenLinkTypen, linkId As Guid, day? As Date, Optional states As IEnumerable(Of NotizStatus) = Nothing) As IEnumerable(Of Note)

    ''' <summary>
    ''' get notes for target object
    ''' </summary>
    Function GetNotes(linkTyp As NotizenLinkTypen, linkId As Guid) As IEnumerable(Of Note)

    ''' <summary>
    ''' get notes for MyDay
    ''' </summary>
    Function GetNotes(employmentUID As Guid, MyDayStartDate As Date, MyDayEndDate As Date, Optional states As IEnumerable(Of NotizStatus) = Nothing) As IEnumerable(Of Note)

End Interface
End Namespace
