' Presents one stored mail for editing and writes every edit straight into the mail model, marking
' it changed in the mails unit of work and triggering the inherited auto-save. A mail arrives
' through InsertMail, which adds a new one or reuses a stored one, or through TrySetMailAsync,
' which loads it by id; the Mail setter then raises change notices for every dependent property
' and starts a background lookup of the linked object's display name. Links and category/group are
' chosen through optional selection commands, so with no command factory those actions report
' themselves unavailable. Enum choice lists are built once in the constructor.
Imports System.Runtime.CompilerServices
Imports Models.CustomerManagement
Imports Models.Employees
Imports Models.Mails
Imports ViewModels.Common.Commands
Imports ViewModels.Mails.Detail
Imports ViewModels.Services

Namespace Mails.Detail
    Public Class StoreMailDetailViewModel
        Inherits AutoSaveViewModelBase

        ''' <summary>
        ''' Required; every edit is marked on its Mails collection, and it also loads, adds and
        ''' saves mails.
        ''' </summary>
        Private _repository As IMailsUnitOfWork
        ''' <summary>
        ''' May be Nothing; each use goes through the null-conditional operator, which makes
        ''' CanSetLink and CanSetCategoryGroup False and the link-name lookup yield no name.
        ''' </summary>
        Private _commands As IMailsCommandsFactory

        Public Sub New(repository As IMailsUnitOfWork, Optional services As IServicesFactory = Nothing, Optional commands As IMailsCommandsFactory = Nothing)
            _repository = ArgumentNull(repository)
            SetServices(services)
            _commands = commands

            ' The display-name function returns Nothing when no services factory was passed, so
            ' the lists still hold every enum value, only without localized names.
            _Visibilities = Models.Common.NameValuePair(Of HumanResourcesEnums.Sichtbarkeitslevel).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))
            _States = Models.Common.NameValuePair(Of HumanResourcesEnums.MailStatus).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))
            _LinkTypes = Models.Common.NameValuePair(Of HumanResourcesEnums.MailLinkTypen).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))
        End Sub

        Private _Visibilities As List(Of Models.Common.NameValuePair(Of HumanResourcesEnums.Sichtbarkeitslevel))
        Public ReadOnly Property Visibilities As List(Of Models.Common.NameValuePair(Of HumanResourcesEnums.Sichtbarkeitslevel))
            Get
                Return _Visibilities
            End Get
        End Property

        Private _States As List(Of Models.Common.NameValuePair(Of HumanResourcesEnums.MailStatus))
        Public ReadOnly Property States As List(Of Models.Common.NameValuePair(Of HumanResourcesEnums.MailStatus))
            Get
                Return _States
            End Get
        End Property

        Private _LinkTypes As List(Of Models.Common.NameValuePair(Of HumanResourcesEnums.MailLinkTypen))
        Public ReadOnly Property LinkTypes As List(Of Models.Common.NameValuePair(Of HumanResourcesEnums.MailLinkTypen))
            Get
                Return _LinkTypes
            End Get
        End Property

        Private _mail As Mail
        Public Property Mail As Mail
            Get
                Return _mail
            End Get
            Set(value As Mail)
                ' Only a mail that differs by Equals resets the view; re-assigning the same mail
                ' raises no notices and starts no name lookup.
                If Not Equals(_mail, value) Then
                    _mail = value
                    OnPropertyChanged(NameOf(Mail))
                    ' Every property read from _mail is announced here, because none of them has
                    ' its own backing field to notice the swap.
                    OnPropertyChanged(NameOf(IsMailSelected))
                    OnPropertyChanged(NameOf(Titel))
                    OnPropertyChanged(NameOf(Note))
                    OnPropertyChanged(NameOf(Visibility))
                    OnPropertyChanged(NameOf(State))
                    OnPropertyChanged(NameOf(CategoryGroupName))
                    OnPropertyChanged(NameOf(LinkTyp))
                    OnPropertyChanged(NameOf(LinkId))
                    OnPropertyChanged(NameOf(Subject))
                    OnPropertyChanged(NameOf(CanSetLink))
                    OnPropertyChanged(NameOf(CanSetCategoryGroup))
                    TryLoadLinkName()
                End If
            End Set
        End Property

        Public ReadOnly Property IsMailSelected As Boolean
            Get
                Return _mail IsNot Nothing
            End Get
        End Property

        Public Property Titel As String
            Get
                Return _mail?.Titel
            End Get
            Set(value As String)
                If IsMailSelected AndAlso Not Equals(_mail.Titel, value) Then
                    _mail.Titel = value
                    OnMailChanged()
                End If
            End Set
        End Property

        Public Property Note As String
            Get
                Return _mail?.Note
            End Get
            Set(value As String)
                If IsMailSelected AndAlso Not Equals(_mail.Note, value) Then
                    _mail.Note = value
                    OnMailChanged()
                End If
            End Set
        End Property

        Public Property Visibility As HumanResourcesEnums.Sichtbarkeitslevel
            Get
                ' With no mail this yields the enum's default value, not a real visibility level.
                Return If(_mail Is Nothing, Nothing, _mail.Visibility)
            End Get
            Set(value As HumanResourcesEnums.Sichtbarkeitslevel)
                If IsMailSelected AndAlso _mail.Visibility <> value Then
                    _mail.Visibility = value
                    OnMailChanged()
                End If
            End Set
        End Property

        Public Property State As HumanResourcesEnums.MailStatus
            Get
                Return If(_mail Is Nothing, Nothing, _mail.State)
            End Get
            Set(value As HumanResourcesEnums.MailStatus)
                If IsMailSelected AndAlso _mail.State <> value Then
                    _mail.State = value
                    OnMailChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property CategoryGroupName As String
            Get
                Dim sizes = ServicesFactory?.GetLocalizationService()
                Return String.Format("{0} / {1}",
                    If(_mail Is Nothing OrElse Not _mail.CategoryId.HasValue, sizes?.NoCategoryLongName, _mail.CategoryName),
                    If(_mail Is Nothing OrElse Not _mail.GroupId.HasValue, sizes?.NoGroupLongName, _mail.GroupName))
            End Get
        End Property

        Public Property LinkTyp As HumanResourcesEnums.MailLinkTypen
            Get
                ' With no mail the getter reports Customer rather than the default, while
                ' CanSetLink is False because no mail is selected.
                Return If(_mail Is Nothing, HumanResourcesEnums.MailLinkTypen.Customer, _mail.LinkTyp)
            End Get
            Set(value As HumanResourcesEnums.MailLinkTypen)
                If IsMailSelected AndAlso _mail.LinkTyp <> value Then
                    _mail.LinkTyp = value
                    ' OnMailChanged raises a notice for LinkTyp through CallerMemberName;
                    ' CanSetLink is raised as well because it picks its selection command by link
                    ' type.
                    OnMailChanged()
                    OnPropertyChanged(NameOf(CanSetLink))
                    ' The old name belongs to the previous link type, so it is looked up again; a
                    ' lookup still running for the old type discards its result.
                    TryLoadLinkName()
                End If
            End Set
        End Property

        Public Property LinkId As Guid
            Get
                Return If(_mail Is Nothing, Nothing, _mail.LinkId)
            End Get
            Set(value As Guid)
                ' A selection that returns the id already stored changes nothing and triggers no
                ' save.
                If IsMailSelected AndAlso _mail.LinkId <> value Then
                    _mail.LinkId = value
                    OnMailChanged()
                    TryLoadLinkName()
                End If
            End Set
        End Property

        Private _linkName As String
        Public ReadOnly Property LinkName As String
            Get
                ' A missing name, whether not found, blank or not yet loaded, falls back to the
                ' localized "not selected" text, and IsLinkNotOk then reports True.
                Return If(_linkName, ServicesFactory?.GetLocalizationService()?.NotSelected)
            End Get
        End Property

        Public ReadOnly Property IsLinkNotOk As Boolean
            Get
                Return _linkName Is Nothing
            End Get
        End Property

        Public ReadOnly Property Subject As String
            Get
                Return _mail?.Subject
            End Get
        End Property

        Private Function GetLinkName(linkTyp As HumanResourcesEnums.MailLinkTypen, linkId As Guid) As String
            Dim getObjectName As IGetObjectNameCommand = _commands?.GetGetObjectNameCommand()
            ' Without a name command even the None type yields Nothing, so LinkName then shows the
            ' "not selected" text instead of "none".
            If getObjectName Is Nothing Then Return Nothing
            Select Case linkTyp
                Case HumanResourcesEnums.MailLinkTypen.None
                    Return ServicesFactory?.GetLocalizationService()?.None
                Case HumanResourcesEnums.MailLinkTypen.Customer
                    Return getObjectName.GetCustomerName(linkId)
                Case HumanResourcesEnums.MailLinkTypen.Contact
                    Return getObjectName.GetContactName(linkId)
                Case HumanResourcesEnums.MailLinkTypen.Employee
                    Return getObjectName.GetEmployeeName(linkId)
                Case HumanResourcesEnums.MailLinkTypen.CustomerProject
                    Return getObjectName.GetCustomerProjectName(linkId)
                Case HumanResourcesEnums.MailLinkTypen.Meeting
                    Return getObjectName.GetMeetingName(linkId)
            End Select
            ' Any link type not listed above gets no name.
            Return Nothing
        End Function

        ''' <summary>
        ''' CallerMemberName fills in the calling property, so the Titel setter raises a notice for
        ''' Titel; callers that are not the changed property, such as SetCategoryGroup, pass the
        ''' name themselves.
        ''' </summary>
        Private Sub OnMailChanged(<CallerMemberName> Optional propertyname As String = Nothing)
            If IsMailSelected Then
                ' The mail is marked in the unit of work before HasChanges is set and the
                ' inherited OnSaveChanges is called.
                _repository.Mails.MarkAsChanged(_mail)
                HasChanges = True
                OnSaveChanges()
                OnPropertyChanged(propertyname)
            End If
        End Sub

        Public ReadOnly Property CanSetLink As Boolean
            Get
                If Not IsMailSelected Then Return False
                Select Case _mail.LinkTyp
                    Case HumanResourcesEnums.MailLinkTypen.Customer
                        Return _commands?.GetSelectCustomerCommand() IsNot Nothing
                    Case HumanResourcesEnums.MailLinkTypen.Contact
                        Return _commands?.GetSelectCustomerContactCommand() IsNot Nothing
                    Case HumanResourcesEnums.MailLinkTypen.Employee
                        Return _commands?.GetSelectEmploymentCommand() IsNot Nothing
                    Case HumanResourcesEnums.MailLinkTypen.CustomerProject
                        Return _commands?.GetSelectCustomerProjectCommand() IsNot Nothing
                    Case HumanResourcesEnums.MailLinkTypen.Meeting
                        Return _commands?.GetSelectMeetingCommand() IsNot Nothing
                End Select
                ' Reached for the None type and any unlisted type, so no selection dialog is
                ' offered for them.
                Return False
            End Get
        End Property

        Public Sub SetLink()
            If Not CanSetLink Then Return

            Select Case _mail.LinkTyp
                Case HumanResourcesEnums.MailLinkTypen.Customer
                    Dim customer As Customer = _commands?.GetSelectCustomerCommand()?.SelectCustomer()
                    ' A cancelled selection returns Nothing and leaves the link untouched.
                    If customer Is Nothing Then Return
                    ' Assigning through the LinkId property, not the field, runs change marking,
                    ' saving and the name reload in its setter.
                    LinkId = customer.CustomerUID

                Case HumanResourcesEnums.MailLinkTypen.Contact
                    Dim contact As Contact = _commands?.GetSelectCustomerContactCommand()?.GetContactPerson(Nothing, False)
                    If contact Is Nothing Then Return
                    LinkId = contact.ContactUID

                Case HumanResourcesEnums.MailLinkTypen.Employee
                    Dim employment As Employment = _commands?.GetSelectEmploymentCommand()?.GetEmployment(Nothing, False, Nothing, Nothing)
                    If employment Is Nothing Then Return
                    LinkId = employment.EmploymentUID

                Case HumanResourcesEnums.MailLinkTypen.CustomerProject
                    Dim project As CustomerProject = _commands?.GetSelectCustomerProjectCommand()?.GetProject(Guid.Empty)
                    If project Is Nothing Then Return
                    LinkId = project.ProjectUID

                Case HumanResourcesEnums.MailLinkTypen.Meeting
                    Dim meeting = _commands?.GetSelectMeetingCommand()?.SearchMeeting()
                    If meeting Is Nothing Then Return
                    LinkId = meeting.MeetingUID
            End Select
        End Sub

        Public ReadOnly Property CanSetCategoryGroup As Boolean
            Get
                Return IsMailSelected AndAlso _commands?.GetSelectCategoryGroupCommand() IsNot Nothing
            End Get
        End Property

        Public Sub SetCategoryGroup()
            If Not CanSetCategoryGroup Then Return

            ' Only categories and groups of the mail type are offered. A cancelled selection
            ' leaves the mail as it was.
            Dim categoryGroup = _commands?.GetSelectCategoryGroupCommand()?.GetCategoryAndGroup(HumanResourcesEnums.KategorieTypen.Mail, HumanResourcesEnums.GruppeTypen.Mail, False, False)
            If categoryGroup Is Nothing Then Return
            ' The fields are set directly, so only the one notice from OnMailChanged below tells
            ' the view that the combined text changed.
            _mail.CategoryId = categoryGroup.Item1.CategoryUID
            _mail.CategoryName = categoryGroup.Item1.Name
            _mail.GroupId = categoryGroup.Item2.GroupUID
            _mail.GroupName = categoryGroup.Item2.Name
            ' The name is passed explicitly because CallerMemberName would supply SetCategoryGroup
            ' here.
            OnMailChanged(NameOf(CategoryGroupName))
        End Sub

        Public Sub InsertMail(mailBase As MailBase, linkTyp As HumanResourcesEnums.MailLinkTypen, linkId As Guid)
            ' Looking up by id first keeps a mail that is already stored from being added a second
            ' time.
            Dim existingMail As Mail = _repository.Mails.GetMail(mailBase.Id)
            Dim userId As Guid? = GetUserEmploymentId()
            ' A new mail needs the current user's employment id. When there is no such id and no
            ' stored mail, Mail is set to Nothing, which clears the selection.
            If existingMail Is Nothing AndAlso userId.HasValue Then
                Dim neuMail = Models.Mails.Mail.Create(mailBase, linkTyp, linkId, userId.Value)
                _repository.Mails.Add(neuMail)
                HasChanges = True
                OnSaveChanges()
                ' Assigned after the add and save call so the new mail is shown through the setter
                ' with all its notices and a name lookup.
                Mail = neuMail
            Else
                Mail = existingMail
            End If
        End Sub

        ''' <summary>
        ''' Async Sub runs fire-and-forget. The name lookup runs on a worker task for the mail and
        ''' link shown when it starts. Its name is taken only while they are still shown, so an
        ''' older lookup that ends last keeps no stale name, and the two notices are raised only
        ''' after _linkName has been assigned.
        ''' </summary>
        Private Async Sub TryLoadLinkName()
            Dim mail = _mail, linkTyp = Me.LinkTyp, linkId = Me.LinkId
            Dim found = Await Task.Factory.StartNew(Function()
                                                        ' A cleared selection needs no lookup and leaves
                                                        ' _linkName as Nothing.
                                                        If mail Is Nothing Then Return Nothing
                                                        Dim name As String = GetLinkName(linkTyp, linkId)
                                                        ' Blank names count as missing, so for example a
                                                        ' contact whose name is only spaces shows the "not
                                                        ' selected" text and sets IsLinkNotOk.
                                                        Return If(String.IsNullOrWhiteSpace(name), Nothing, name)
                                                    End Function)
            ' Compares against the values captured at the start, so the name is kept only while
            ' the mail and link are the same.
            If mail IsNot _mail OrElse linkTyp <> Me.LinkTyp OrElse linkId <> Me.LinkId Then Return
            _linkName = found
            OnPropertyChanged(NameOf(LinkName))
            OnPropertyChanged(NameOf(IsLinkNotOk))
        End Sub

        Public Async Function TrySetMailAsync(mailBase As MailBase) As Task
            ' A Nothing argument keeps the current mail; a stored mail that is not found clears
            ' the selection once the load finishes.
            If mailBase IsNot Nothing Then
                Dim t = Task.Factory.StartNew(Function() _repository.Mails.GetMail(mailBase.Id))
                ' The lookup runs on a worker task, but Mail is assigned after the await so its
                ' notices are raised from the caller's context.
                Mail = Await t
            End If
        End Function

        Public Async Function SaveChangesAsync() As Task
            Await Task.Factory.StartNew(Sub()
                                            _repository.Mails.SaveChanges()
                                            ' HasChanges is cleared only once SaveChanges has
                                            ' returned; if it throws, the flag stays True and the
                                            ' awaited task carries the exception.
                                            HasChanges = False
                                        End Sub)
        End Function

    End Class
End Namespace
