' A view model that loads, edits, deletes and creates protocol records linked to one or more
' entities, working through an IProtocolsUnitOfWork and exposing the selected protocol's fields as
' bindable properties. Each LoadProtocolsAsync overload stores its link filter in _linkTyps and
' _linkUIDs and queries on a background task; a version counter throws away results from loads
' that a newer load has overtaken. Every edit to the selected protocol goes through
' OnProtocolChanged, which marks the entity changed, sets HasChanges, calls OnSaveChanges and
' raises RefreshProtocols. The Writers list, with an empty entry appended, is used to resolve the
' selected protocol's writer. SetNewProtocolWriter must run before CreateProtocol for a new
' protocol to get a writer.
Imports System.Runtime.CompilerServices
Imports System.Collections.ObjectModel
Imports ViewModels.Common
Imports ViewModels.Services
Imports System.Data.Entity
Imports Models.Common
Imports Models.MeetingManagement
Imports HumanResourcesEnums
Imports Models.Controlling
Imports Models.Sales
Imports Models.Marketing

Namespace Common
Public Class ProtocolsViewModel
  Inherits AutoSaveViewModelBase

  Private _repository As IProtocolsUnitOfWork
  Private _exceptionHandler As IExceptionHandler
  Private _localizationService As IViewModelStringsService
  Private _userEmploymentUID As Guid

  Public Sub New(repository As IProtocolsUnitOfWork, userEmploymentUID As Guid,
                 Optional exceptionHandler As IExceptionHandler = Nothing,
                 Optional localizationService As IViewModelStringsService = Nothing,
                 Optional enumNamesService As IEnumNamesService = Nothing)
    ' Only the repository is required. The other services are always reached through ?., so each
    ' of them may be Nothing.
    If repository Is Nothing Then Throw New ArgumentNullException("repository")
    _repository = repository
    _userEmploymentUID = userEmploymentUID
    _exceptionHandler = exceptionHandler
    _localizationService = localizationService

    ' The names service may be Nothing. In that case namesService?.GetName yields Nothing, so the
    ' pairs carry no display names.
    Call LoadEnums(enumNamesService)

  End Sub

  Private Sub LoadEnums(namesService As IEnumNamesService)
    _visibilitys = NameValuePair(Of Sichtbarkeitslevel).CreateList(Function(s As Sichtbarkeitslevel) namesService?.GetName(s))
    _internExterns = NameValuePair(Of ProtokollInternExtern).CreateList(Function(s As ProtokollInternExtern) namesService?.GetName(s))
    _outputs = NameValuePair(Of ProtokollAusgabe).CreateList(Function(s As ProtokollAusgabe) namesService?.GetName(s))
  End Sub

  Private _visibilitys As List(Of NameValuePair(Of Sichtbarkeitslevel))
  Public ReadOnly Property Visibilitys As IReadOnlyCollection(Of NameValuePair(Of Sichtbarkeitslevel))
    Get
      Return _visibilitys
    End Get
  End Property

  Private _internExterns As List(Of NameValuePair(Of ProtokollInternExtern))
  Public ReadOnly Property InternExterns As IReadOnlyCollection(Of NameValuePair(Of ProtokollInternExtern))
    Get
      Return _internExterns
    End Get
  End Property

  Private _outputs As List(Of NameValuePair(Of ProtokollAusgabe))
  Public ReadOnly Property Outputs As IReadOnlyCollection(Of NameValuePair(Of ProtokollAusgabe))
    Get
      Return _outputs
    End Get
  End Property

#Region " Protocols "

  Private _protocols As ObservableCollection(Of Protocol) = New ObservableCollection(Of Protocol)
  Public Property Protocols As ObservableCollection(Of Protocol)
    Get
      Return _protocols
    End Get
    Set
      ' Assigning a new collection also selects its first protocol, or no protocol when the
      ' collection is empty.
      If Not Object.Equals(_protocols, value) Then
        _protocols = value
        Call OnPropertyChanged("Protocols")
        Me.SelectedProtocol = value.FirstOrDefault
      End If
    End Set
  End Property

  Private _selectedProtocol As Protocol
  Public Property SelectedProtocol As Protocol
    Get
      Return _selectedProtocol
    End Get
    Set
      ' Name, Text, Visibility, InternExtern and Output all read through _selectedProtocol, so
      ' each of them is re-announced whenever the selection changes.
      If Not Object.Equals(_selectedProtocol, value) Then
        _selectedProtocol = value
        Call OnPropertyChanged("SelectedProtocol")
        Call OnPropertyChanged("IsProtocolSelected")
        Call OnPropertyChanged("Name")
        Call OnPropertyChanged("Text")

        Call OnPropertyChanged("Visibility")
        Call OnPropertyChanged("InternExtern")
        Call OnPropertyChanged("Output")

        ' The writer is resolved from _allWriters by WriterUID. If nothing matches, ProtocolWriter
        ' becomes Nothing. Because the ProtocolWriter setter calls OnProtocolChanged whenever the
        ' resolved writer differs from the current one, just selecting a protocol can mark it
        ' changed and trigger a save.
        If Me.IsProtocolSelected AndAlso _selectedProtocol.WriterUID IsNot Nothing Then
          Me.ProtocolWriter = _allWriters.FirstOrDefault(Function(s) s.WriterUID.HasValue AndAlso s.WriterUID.Value = _selectedProtocol.WriterUID.Value)
          Return
        End If
        ' A protocol without a writer maps to the empty entry that the Writers setter appends,
        ' since that entry is the one whose WriterUID has no value.
        If Me.IsProtocolSelected AndAlso _selectedProtocol.WriterUID Is Nothing Then
          Me.ProtocolWriter = _allWriters.FirstOrDefault(Function(s) Not s.WriterUID.HasValue)
        End If

      End If
    End Set
  End Property

  Public ReadOnly Property IsProtocolSelected As Boolean
    Get
      Return _selectedProtocol IsNot Nothing
    End Get
  End Property

  Public Property Name As String
    Get
      Return _selectedProtocol?.Titel
    End Get
    Set
      ' VB string comparison treats Nothing and "" as equal. So writing "" to a protocol whose
      ' Titel is Nothing does not count as a change.
      If IsProtocolSelected AndAlso value <> _selectedProtocol.Titel Then
        _selectedProtocol.Titel = value
        Call OnProtocolChanged()
      End If
    End Set
  End Property

  Public Property Text As String
    Get
      Return _selectedProtocol?.Text
    End Get
    Set
      If IsProtocolSelected AndAlso value <> _selectedProtocol.Text Then
        _selectedProtocol.Text = value
        Call OnProtocolChanged()
      End If
    End Set
  End Property

  Private _protocolWriter As ProtocolWriter
  Public ReadOnly Property WriterName As String
    Get
      ' When no writer is assigned, the localized NotAssigned text is shown instead.
      Return If(_protocolWriter?.Name, _localizationService?.NotAssigned)
    End Get
  End Property

  Public Property Visibility As Sichtbarkeitslevel
    Get
      ' With no protocol selected, the getter returns the enum's default value, 0.
      Return (_selectedProtocol?.Visibility).GetValueOrDefault()
    End Get
    Set
      If IsProtocolSelected AndAlso _selectedProtocol.Visibility <> value Then
        _selectedProtocol.Visibility = value
        Call OnProtocolChanged()
      End If
    End Set
  End Property

  Public Property InternExtern As ProtokollInternExtern
    Get
      Return (_selectedProtocol?.InterExtern).GetValueOrDefault()
    End Get
    Set
      If IsProtocolSelected AndAlso _selectedProtocol.InterExtern <> value Then
        _selectedProtocol.InterExtern = value
        Call OnProtocolChanged()
      End If
    End Set
  End Property

  Public Property Output As ProtokollAusgabe
    Get
      Return (_selectedProtocol?.Output).GetValueOrDefault()
    End Get
    Set
      If IsProtocolSelected AndAlso _selectedProtocol.Output <> value Then
        _selectedProtocol.Output = value
        Call OnProtocolChanged()
      End If
    End Set
  End Property

  Public Property ProtocolWriter As ProtocolWriter
    Get
      Return _protocolWriter
    End Get
    Set
      ' A writer is only taken over while a protocol is selected. A non-null writer copies its
      ' details into the protocol through SetProtocolWriterInfo. Assigning Nothing skips that copy
      ' but still marks the protocol changed and saves it.
      If IsProtocolSelected AndAlso Not Object.Equals(_protocolWriter, value) Then
        _protocolWriter = value
        _protocolWriter?.SetProtocolWriterInfo(_selectedProtocol)
        Call OnProtocolChanged()

        Call OnPropertyChanged("WriterName")

        RaiseEvent RefreshProtocols(Me)
      End If
    End Set
  End Property

  Public Event RefreshProtocols(sender As Object)


  ''' <summary>
  ''' CallerMemberName fills in the calling property, so the Name setter ends up raising
  ''' PropertyChanged("Name"). The order is: mark the protocol changed, set HasChanges, save, then
  ''' notify and refresh.
  ''' </summary>
  Private Sub OnProtocolChanged(<CallerMemberName> Optional propertyName As String = Nothing)
    If Me.IsProtocolSelected Then
      Call _repository.Protocols.MarkAsChanged(_selectedProtocol)
      Me.HasChanges = True
      Call OnSaveChanges()
      Call OnPropertyChanged(propertyName)
      RaiseEvent RefreshProtocols(Me)
    End If
  End Sub

  Private _writerTyp As ProtokollVerfasserTypen = ProtokollVerfasserTypen.Keine
  Private _writerUID As Guid?


  ''' <summary>
  ''' This only stores the writer type and UID. CreateProtocol uses them, and so does the
  ''' FilterOnCurrentWriter filter. No reload happens here.
  ''' </summary>
  Public Sub SetNewProtocolWriter(typ As ProtokollVerfasserTypen, writerId As Guid?)
    _writerTyp = typ
    _writerUID = writerId

  End Sub

  Private _filterOnCurrentWriter As Boolean
  Public Property FilterOnCurrentWriter As Boolean
    Get
      ' The filter reports False while no writer UID has been set, even if the stored flag is
      ' True.
      If Not _writerUID.HasValue Then Return False
      Return _filterOnCurrentWriter
    End Get
    Set
      If _filterOnCurrentWriter <> value Then
        _filterOnCurrentWriter = value
        Call OnPropertyChanged("FilterOnCurrentWriter")
        ' The reload reuses the link filter from the last LoadProtocolsAsync call.
        Call TryLoadProtocols()
      End If
    End Set
  End Property

  Private _allWriters As List(Of ProtocolWriter) = New List(Of ProtocolWriter)
  Public Property Writers As IEnumerable(Of ProtocolWriter)
    Get
      Return _allWriters
    End Get
    Set
      If Not Object.Equals(_allWriters, value) Then
        ' The incoming sequence is copied, and the empty writer is appended at the end. The
        ' current selection's writer is then resolved against the new list.
        _allWriters = value.ToList
        _allWriters.Add(GetEmptyWriter)

        Call OnPropertyChanged("Writers")
        If Me.IsProtocolSelected AndAlso _selectedProtocol.WriterUID IsNot Nothing Then
          Me.ProtocolWriter = _allWriters.FirstOrDefault(Function(s) s.WriterUID.HasValue AndAlso s.WriterUID.Value = _selectedProtocol.WriterUID.Value)
        ElseIf Me.IsProtocolSelected AndAlso _selectedProtocol.WriterUID Is Nothing Then
          Me.ProtocolWriter = _allWriters.FirstOrDefault(Function(s) Not s.WriterUID.HasValue)
        Else
          Me.ProtocolWriter = Nothing
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' The empty writer stands for "no writer": it has no WriterUID, takes the localized None text as
  ''' its name, and has type Keine.
  ''' </summary>
  Private Function GetEmptyWriter() As ProtocolWriter
    Dim result As ProtocolWriter = New ProtocolWriter
    result.WriterUID = Nothing
    result.Name = _localizationService?.None
    result.WriterTyp = ProtokollVerfasserTypen.Keine
    Return result
  End Function


  ''' <summary>
  ''' This runs on a background task. The current writer UID is passed as a filter only while
  ''' FilterOnCurrentWriter is True. Duplicates are dropped by ProtocolUID, keeping the first
  ''' occurrence; for example, a result of A, B, A becomes A, B.
  ''' </summary>
  Private Function GetProtocols() As IEnumerable(Of Protocol)

    Dim writerId As Guid? = If(Me.FilterOnCurrentWriter, _writerUID, Nothing)
    Dim prots As IEnumerable(Of Protocol) = _repository.Protocols.GetProtocols(_linkTyps, _linkUIDs, writerId)
    Dim result As List(Of Protocol) = New List(Of Protocol)
    For Each item As Protocol In prots
      If Not result.Select(Function(s) s.ProtocolUID).Contains(item.ProtocolUID) Then
        result.Add(item)
      End If
    Next
    Return result
  End Function

  ''' <summary>
  ''' Assigning an empty collection already clears the selection through the Protocols setter.
  ''' Setting SelectedProtocol to Nothing afterwards keeps that explicit.
  ''' </summary>
  Public Sub ClearProtocols()
    Me.Protocols = New ObservableCollection(Of Protocol)
    Me.SelectedProtocol = Nothing
    RaiseEvent RefreshProtocols(Me)
  End Sub

  ''' <summary>
  ''' Maps a writer type to the participant type used for the lookup. Erstellt, and every unlisted
  ''' type, maps to ErstelltBearbeitet.
  ''' </summary>
  Private Function GetParticipationTyp(typ As ProtokollVerfasserTypen) As TerminTeilnehmerarten
    Select Case typ
      Case ProtokollVerfasserTypen.Bearbeiter
        Return TerminTeilnehmerarten.Bearbeiter
      Case ProtokollVerfasserTypen.Genelmigt
        Return TerminTeilnehmerarten.Genehmigt
      Case ProtokollVerfasserTypen.Erstellt
        Return TerminTeilnehmerarten.ErstelltBearbeitet
      Case Else
        Return TerminTeilnehmerarten.ErstelltBearbeitet
    End Select
  End Function

  Public Event FocusProtocol(sender As Object)
  Public Event NewProtocol(sender As Object)

#Region " Delete methods "

  ''' <summary>
  ''' Matching protocols that are already loaded are deleted and removed from the bound collection.
  ''' ToList takes a snapshot, so the collection can be changed inside the loop. The repository is
  ''' then asked for all protocols of the link, and those are deleted as well, which covers
  ''' protocols that were never loaded.
  ''' </summary>
  Public Sub RemoveAllProtocols(linkTyp As ProtokollLinkTypen, linkId As Guid)
    For Each prot In _protocols.Where(Function(s) s.LinkType = linkTyp AndAlso s.LinkUID = linkId).ToList
      Call _repository.Protocols.Delete(prot)
      Call _protocols.Remove(prot)
    Next

    Dim protocols As IEnumerable(Of Protocol) = _repository.Protocols.GetProtocols(linkTyp, linkId)
    For Each prot In protocols
      Call _repository.Protocols.Delete(prot)
    Next

    Call Me.OnSaveChanges()

    ' After removal, the first remaining protocol is selected, or none if nothing is left.
    Me.SelectedProtocol = Me._protocols.FirstOrDefault

    RaiseEvent FocusProtocol(Me)

  End Sub

  ''' <summary>
  ''' Deletes the selected protocol, saves, then moves the selection to the first remaining protocol
  ''' and asks the view to focus it.
  ''' </summary>
  Public Sub RemoveProtocol()
    If Me.IsProtocolSelected Then
      Call _repository.Protocols.Delete(_selectedProtocol)
      Call _protocols.Remove(_selectedProtocol)
      Me.HasChanges = True
      Call Me.OnSaveChanges()

      Me.SelectedProtocol = Me._protocols.FirstOrDefault

      RaiseEvent FocusProtocol(Me)
    End If
  End Sub

#End Region

#End Region

#Region " Load Protocols "

#Region " Async "

  ''' <summary>
  ''' BusyOperations is incremented here and decremented in Finally, so it stays balanced on
  ''' success, on error and on the early return. Example of the version check: load 1 sets
  ''' _loadVersion to 1 and load 2 sets it to 2; when load 1 finishes, 1 &lt;&gt; 2, so its results
  ''' are dropped.
  ''' </summary>
  Public Async Function LoadProtocolsAsync(linkTyp As ProtokollLinkTypen, linkUID As Guid) As Task
    Try
      Me.BusyOperations += 1
      Me._linkTyps = {linkTyp}
      Me._linkUIDs = {linkUID}
      _loadVersion += 1
      Dim version As Integer = _loadVersion
      Dim results As IEnumerable(Of Protocol) = Await Task.Factory.StartNew(AddressOf GetProtocols)
      If version <> _loadVersion Then Return
      Me.Protocols = New ObservableCollection(Of Protocol)(results)
    Catch ex As Exception
      ' Errors are passed to the optional handler. Without a handler, they are swallowed.
      Call _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingProtocols, ex, NameOf(LoadProtocolsAsync))
    Finally
      Me.BusyOperations -= 1
    End Try
  End Function

  Public Async Function LoadProtocolsAsync(linkTyps As ProtokollLinkTypen, linkUIDs As IEnumerable(Of Guid)) As Task
    Try
      Me.BusyOperations += 1
      ' The single link type is wrapped in an array so that GetProtocols always receives
      ' sequences.
      Me._linkTyps = {linkTyps}
      Me._linkUIDs = linkUIDs
      _loadVersion += 1
      Dim version As Integer = _loadVersion
      Dim results As IEnumerable(Of Protocol) = Await Task.Factory.StartNew(AddressOf GetProtocols)
      If version <> _loadVersion Then Return
      Me.Protocols = New ObservableCollection(Of Protocol)(results)
    Catch ex As Exception
      Call _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingProtocols, ex, NameOf(LoadProtocolsAsync))
    Finally
      Me.BusyOperations -= 1
    End Try
  End Function


  ''' <summary>
  ''' These hold the filter of the most recent load, which GetProtocols and TryLoadProtocols read.
  ''' </summary>
  Private _linkTyps As IEnumerable(Of ProtokollLinkTypen)
  Private _linkUIDs As IEnumerable(Of Guid)

  Private _loadVersion As Integer

  Public Async Function LoadProtocolsAsync(linkTypes As IEnumerable(Of ProtokollLinkTypen), linkIds As IEnumerable(Of Guid)) As Task
    Try
      Me.BusyOperations += 1
      _linkTyps = linkTypes
      _linkUIDs = linkIds
      _loadVersion += 1
      Dim version As Integer = _loadVersion
      Dim results As IEnumerable(Of Protocol) = Await Task.Factory.StartNew(AddressOf GetProtocols)
      If version <> _loadVersion Then Return
      Me.Protocols = New ObservableCollection(Of Protocol)(results)
    Catch ex As Exception
      Call _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingProtocols, ex, NameOf(LoadProtocolsAsync))
    Finally
      Me.BusyOperations -= 1
    End Try
  End Function

  ''' <summary>
  ''' Async Sub is fire-and-forget. Exceptions raised during loading are already handled inside
  ''' LoadProtocolsAsync.
  ''' </summary>
  Private Async Sub TryLoadProtocols()
    Await LoadProtocolsAsync(_linkTyps, _linkUIDs)
  End Sub

#End Region

#Region " Protocol Writers "

  ''' <summary>
  ''' Writers are cached per writer type and keyed by the id passed to GetWriter. The cache is
  ''' filled lazily by GetWriter.
  ''' </summary>
  Private _writers As Dictionary(Of ProtokollVerfasserTypen, Dictionary(Of Guid, ProtocolWriter)) = New Dictionary(Of ProtokollVerfasserTypen, Dictionary(Of Guid, ProtocolWriter)) From {
      {ProtokollVerfasserTypen.Bearbeiter, New Dictionary(Of Guid, ProtocolWriter)},
      {ProtokollVerfasserTypen.Genelmigt, New Dictionary(Of Guid, ProtocolWriter)},
      {ProtokollVerfasserTypen.Erstellt, New Dictionary(Of Guid, ProtocolWriter)}
      }

  ''' <summary>
  ''' A cached writer is returned directly. Otherwise the first participation for the id and mapped
  ''' participant type is fetched on a background task. When no participant is found, Nothing is
  ''' returned and nothing is cached, so the next call queries again.
  ''' </summary>
  Private Async Function GetWriter(typ As ProtokollVerfasserTypen, id As Guid) As Task(Of ProtocolWriter)
    If typ = 99 Then
      Return Nothing
    Else
      If _writers(typ).ContainsKey(id) Then
        Return _writers(typ)(id)
      End If
      Dim participationTyp As TerminTeilnehmerarten = GetParticipationTyp(typ)
      Dim participant As Participant = Await Task.Factory.StartNew(Function() _repository.Participants.GetParticipations(id, participationTyp).FirstOrDefault)
      If participant Is Nothing Then Return Nothing
      Dim result = New ProtocolWriter With {.Icon = participant.TypeItemFoto, .Name = participant.TypeItemName,
        .ShortName = participant.TypeItemShortName, .WriterTyp = typ, .WriterUID = participant.TypeItemUID}
      ' The cache key is the requested id, while the writer's WriterUID comes from the
      ' participant's TypeItemUID.
      Call _writers(typ).Add(id, result)
      Return result
    End If
  End Function


#End Region

  Public Async Function CreateProtocol(linkTyp As ProtokollLinkTypen, linkId As Guid, linkName As String) As Task
    ' A writer is looked up only when SetNewProtocolWriter supplied a UID. Otherwise the type is
    ' Keine and the writer fields stay Nothing.
    Dim writer As ProtocolWriter = If(_writerUID.HasValue, Await GetWriter(_writerTyp, _writerUID.Value), Nothing)
    Dim writerTyp As ProtokollVerfasserTypen = If(_writerUID.HasValue, _writerTyp, ProtokollVerfasserTypen.Keine)

    Dim protocol As New Protocol With {.CreatedAt = Date.Now, .CreatorUID = _userEmploymentUID,
      .LinkType = linkTyp, .LinkUID = linkId, .LinkName = linkName, .ProtocolUID = Guid.NewGuid,
      .Titel = _localizationService?.NewProtocol, .WriterImage = writer?.Icon, .WriterName = writer?.Name,
      .WriterShortname = writer?.ShortName, .WriterType = writerTyp, .WriterUID = _writerUID}
    ' The new protocol is added to the repository and to the bound collection. No save is
    ' requested at this point.
    Call _repository.Protocols.Add(protocol)

    Call _protocols.Add(protocol)

    ' Selecting the new protocol resolves its writer from _allWriters. Through the ProtocolWriter
    ' setter, that can mark the protocol changed and save it.
    Me.SelectedProtocol = protocol

    RaiseEvent FocusProtocol(Me)
    RaiseEvent NewProtocol(Me)
  End Function

#End Region

End Class
End Namespace
