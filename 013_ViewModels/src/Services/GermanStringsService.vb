Imports System.Text
Imports HumanResourcesEnums

Namespace Services
''' <summary>
''' German implementation of IViewModelStringsService. The class has no fields, so every member's
''' result depends only on its arguments. Most getters return a fixed literal, and only the members
''' with parameters build their text on each call.
''' </summary>
Public Class GermanStringsService
	Implements IViewModelStringsService

	''' <summary>
	''' The Implements clause ties each getter to its interface member, not the property name.
	''' Renaming a property here leaves callers that go through IViewModelStringsService unchanged,
	''' but the clause must name an existing interface member exactly or the class stops compiling.
	''' A getter that returns a literal gives the same text on every read, because nothing in the
	''' class changes between calls.
	''' </summary>
	ReadOnly Property ErrorLoadingBookingAccounts As String Implements IViewModelStringsService.ErrorLoadingBookingAccounts
		Get
			' The loading errors follow one pattern: "Fehler beim Laden" plus the object in the
			' genitive. The article is "der" before a feminine singular or any plural, as in "der
			' Buchungskonten", and "des" before a masculine or neuter singular, as in "des
			' Infoboards" further down. A new sibling message should keep that agreement.
			Return "Fehler beim Laden der Buchungskonten"
		End Get
	End Property

	''' <summary>
	''' Like most Error* texts, this one ends without a full stop. A few, such as
	''' ErrorCreatingSerialnumbersFile, end in "." and others end in "!", so a caller that joins
	''' further text after one of these cannot count on uniform closing punctuation.
	''' </summary>
	ReadOnly Property ErrorLoadingBookingData As String Implements IViewModelStringsService.ErrorLoadingBookingData
		Get
			Return "Fehler beim Laden der Buchungsdaten"
		End Get
	End Property

	''' <summary>
	''' This text names no object, unlike its siblings, so it reads the same whatever failed to
	''' load. ErrorSavingData is its saving counterpart, built the same way with "Speichern".
	''' </summary>
	ReadOnly Property ErrorLoadingData As String Implements IViewModelStringsService.ErrorLoadingData
		Get
			Return "Fehler beim Laden der Daten"
		End Get
	End Property

	''' <summary>
	''' ReportProgressLoadingMetadata uses the same noun for its progress text, "Lade Metadaten...".
	''' Rewording one of the pair usually means rewording the other so the two still match.
	''' </summary>
	ReadOnly Property ErrorLoadingMetadata As String Implements IViewModelStringsService.ErrorLoadingMetadata
		Get
			Return "Fehler beim Laden der Metadaten"
		End Get
	End Property

	ReadOnly Property ErrorLoadingMoneyAccounts As String Implements IViewModelStringsService.ErrorLoadingMoneyAccounts
		Get
			Return "Fehler beim Laden der Geldkonten"
		End Get
	End Property

	''' <summary>
	''' "Status" has the same form in singular and plural, so the compound "Statuswerte" makes the
	''' plural clear here. ErrorSettingState keeps the bare "des Status", which is also unchanged in
	''' the genitive.
	''' </summary>
	ReadOnly Property ErrorLoadingStates As String Implements IViewModelStringsService.ErrorLoadingStates
		Get
			Return "Fehler beim Laden der Statuswerte"
		End Get
	End Property

	''' <summary>
	''' Pairs with ErrorLoadingBookingData through the same noun, "Buchungsdaten". Only the verb
	''' differs, "Speichern" against "Laden".
	''' </summary>
	ReadOnly Property ErrorSavingBookingData As String Implements IViewModelStringsService.ErrorSavingBookingData
		Get
			Return "Fehler beim Speichern der Buchungsdaten"
		End Get
	End Property

	''' <summary>
	''' German "kein" agrees with the gender of the noun it stands for: "Keiner" for masculine nouns
	''' such as Status, "Keine" for feminine ones, "Keins" for neuter ones. Keep the form in step
	''' with the noun when changing the wording.
	''' </summary>
	ReadOnly Property NoStateLongName As String Implements IViewModelStringsService.NoStateLongName
		Get
			Return "Keiner"
		End Get
	End Property

	''' <summary>
	''' Returns the same "-/-" as NotSelected. The two are separate properties, so either text can
	''' change without touching the other.
	''' </summary>
	ReadOnly Property NotAssigned As String Implements IViewModelStringsService.NotAssigned
		Get
			' NotSelected returns the same text. A value comparison cannot tell which of the two a
			' control is showing, so code that needs to know must keep that fact itself rather
			' than compare strings.
			Return "-/-"
		End Get
	End Property

	''' <summary>
	''' "Infoboard" takes "des" and the genitive "-s", the masculine or neuter singular pattern. The
	''' other loading errors around it use "der" with plural nouns.
	''' </summary>
	ReadOnly Property ErrorLoadingInfoboard As String Implements IViewModelStringsService.ErrorLoadingInfoboard
		Get
			Return "Fehler beim Laden des Infoboards"
		End Get
	End Property

	''' <summary>
	''' Returns the same text as ErrorSettingState, while ErrorSettingTaskState names
	''' "Aufgabenstatus". The three are separate properties and can diverge.
	''' </summary>
	ReadOnly Property ErrorSavingTaskState As String Implements IViewModelStringsService.ErrorSavingTaskState
		Get
			' "Status" adds no "-s" in the genitive, so "des Status" is the correct singular form.
			' This also explains why ErrorSettingTaskState, with the compound "Aufgabenstatus",
			' has no genitive ending either.
			Return "Fehler beim Setzen des Status"
		End Get
	End Property

	''' <summary>
	''' Feminine form, matching "Kategorie".
	''' </summary>
	ReadOnly Property NoCategoryLongName As String Implements IViewModelStringsService.NoCategoryLongName
		Get
			Return "Keine"
		End Get
	End Property

	''' <summary>
	''' Feminine form, matching "Gruppe".
	''' </summary>
	ReadOnly Property NoGroupLongName As String Implements IViewModelStringsService.NoGroupLongName
		Get
			Return "Keine"
		End Get
	End Property

	''' <summary>
	''' Masculine form, matching "Typ".
	''' </summary>
	ReadOnly Property NoTypeLongName As String Implements IViewModelStringsService.NoTypeLongName
		Get
			Return "Keiner"
		End Get
	End Property

	''' <summary>
	''' NoCategoryLongName, NoGroupLongName, NoTypeLongName and NewCategory, NewGroup and NewType
	''' use the same three nouns. "Kategorie" and "Gruppe" are feminine and take "Keine" and "Neue",
	''' while "Typ" is masculine and takes "Keiner" and "Neuer". A change of noun needs all of these
	''' forms to agree again.
	''' </summary>
	ReadOnly Property ErrorLoadingCategories As String Implements IViewModelStringsService.ErrorLoadingCategories
		Get
			Return "Fehler beim Laden der Kategorien"
		End Get
	End Property

	ReadOnly Property ErrorLoadingGroups As String Implements IViewModelStringsService.ErrorLoadingGroups
		Get
			Return "Fehler beim Laden der Gruppen"
		End Get
	End Property

	ReadOnly Property ErrorLoadingTypes As String Implements IViewModelStringsService.ErrorLoadingTypes
		Get
			Return "Fehler beim Laden der Typen"
		End Get
	End Property

	''' <summary>
	''' The generic saving counterpart of ErrorLoadingData. It names no object, so it fits any
	''' failed save, and it ends without punctuation like its loading twin.
	''' </summary>
	ReadOnly Property ErrorSavingData As String Implements IViewModelStringsService.ErrorSavingData
		Get
			Return "Fehler beim Speichern der Daten"
		End Get
	End Property

	''' <summary>
	''' Several All* properties return the same "Alle". Each is a separate property, so one list's
	''' caption can change on its own.
	''' </summary>
	ReadOnly Property AllBusinesses As String Implements IViewModelStringsService.AllBusinesses
		Get
			Return "Alle"
		End Get
	End Property

	ReadOnly Property AllDepartments As String Implements IViewModelStringsService.AllDepartments
		Get
			Return "Alle"
		End Get
	End Property

	''' <summary>
	''' "Lesevermerk" is masculine, hence "des Lesevermerks" with the genitive "-s". The verb
	''' "Erstellen" matches ErrorCreatingTask, while ErrorCreatingFeed uses "Anlegen" for the same
	''' kind of action.
	''' </summary>
	ReadOnly Property ErrorCreatingReadMark As String Implements IViewModelStringsService.ErrorCreatingReadMark
		Get
			Return "Fehler beim Erstellen des Lesevermerks"
		End Get
	End Property

	ReadOnly Property ErrorLoadingTaskTemplates As String Implements IViewModelStringsService.ErrorLoadingTaskTemplates
		Get
			Return "Fehler beim Laden der Aufgabenvorlagen"
		End Get
	End Property

	ReadOnly Property NotAssignedTaskProject As String Implements IViewModelStringsService.NotAssignedTaskProject
		Get
			' The value is a plain noun, not a not-assigned phrase such as NotAssigned's "-/-".
			' Any text comparison against a real project whose name is spelled the same would
			' match this value too.
			Return "Eingang"
		End Get
	End Property

	ReadOnly Property ErrorLoadingEmployees As String Implements IViewModelStringsService.ErrorLoadingEmployees
		Get
			Return "Fehler beim Laden der Mitarbeiter"
		End Get
	End Property

	ReadOnly Property ErrorLoadingTaskData As String Implements IViewModelStringsService.ErrorLoadingTaskData
		Get
			' The text names a single task, "der Aufgabe". The "Data" in the member name has no
			' counterpart in the wording, while ErrorLoadingTaskTemplates and
			' ErrorLoadingTaskContext name their own objects.
			Return "Fehler beim Laden der Aufgabe"
		End Get
	End Property

	ReadOnly Property NotSelected As String Implements IViewModelStringsService.NotSelected
		Get
			Return "-/-"
		End Get
	End Property

	ReadOnly Property ErrorCreatingTask As String Implements IViewModelStringsService.ErrorCreatingTask
		Get
			Return "Fehler beim Erstellen der Aufgabe"
		End Get
	End Property

	ReadOnly Property ErrorCreatingFeed As String Implements IViewModelStringsService.ErrorCreatingFeed
		Get
			' Uses "Anlegen", where ErrorCreatingTask uses "Erstellen" for the same kind of
			' action. A search of the texts by one German verb will therefore miss the other
			' creation messages.
			Return "Fehler beim Anlegen des Feeds"
		End Get
	End Property

	ReadOnly Property ErrorSettingFeedOnHold As String Implements IViewModelStringsService.ErrorSettingFeedOnHold
		Get
			' "Zurückstellen" is the German verb for putting something on hold. "des Feeds" treats
			' Feed as masculine, which matches "Neuer Feed" in NewFeed.
			Return "Fehler beim Zurückstellen des Feeds"
		End Get
	End Property

	ReadOnly Property ErrorLoadingAnswers As String Implements IViewModelStringsService.ErrorLoadingAnswers
		Get
			Return "Fehler beim Laden der Antworten"
		End Get
	End Property

	ReadOnly Property NoEmploymentLongName As String Implements IViewModelStringsService.NoEmploymentLongName
		Get
			' Unlike the bare "Keiner" of NoStateLongName, this value carries its noun. Before a
			' masculine noun German uses "Kein" without an ending, and only the standalone form
			' takes "-er", so dropping the noun would also mean changing "Kein" to "Keiner".
			Return "Kein Mitarbeiter"
		End Get
	End Property

	ReadOnly Property ErrorCreatingPin As String Implements IViewModelStringsService.ErrorCreatingPin
		Get
			' The single-pin messages (create, save, delete, edit, open link) all use the singular
			' genitive "des Pins", while loading uses the plural "der Pins". "Pin" is masculine
			' throughout, as "Neuer Pin" in NewPin shows.
			Return "Fehler beim erstellen des Pins"
		End Get
	End Property

	ReadOnly Property ErrorLoadingEmployment As String Implements IViewModelStringsService.ErrorLoadingEmployment
		Get
			Return "Fehler beim laden des Mitarbeiters"
		End Get
	End Property

	ReadOnly Property ErrorLoadingPins As String Implements IViewModelStringsService.ErrorLoadingPins
		Get
			Return "Fehler beim laden der Pins"
		End Get
	End Property

	ReadOnly Property ErrorLoadingPinToTyps As String Implements IViewModelStringsService.ErrorLoadingPinToTyps
		Get
			Return "Fehler beim Laden der Pin-Empfänger Typen"
		End Get
	End Property

	ReadOnly Property ErrorLoadingPrios As String Implements IViewModelStringsService.ErrorLoadingPrios
		Get
			' "Prioritäten" contains an umlaut, like many texts in this class. The source file's
			' encoding has to keep such characters intact, or the compiled literal will hold
			' different characters than the ones shown here.
			Return "Fehler beim Laden der Prioritäten"
		End Get
	End Property

	ReadOnly Property ErrorSavingPin As String Implements IViewModelStringsService.ErrorSavingPin
		Get
			Return "Fehler beim speichern des Pins"
		End Get
	End Property

	ReadOnly Property ErrorDeletingPin As String Implements IViewModelStringsService.ErrorDeletingPin
		Get
			Return "Fehler beim löschen des Pins"
		End Get
	End Property

	ReadOnly Property ErrorEditPin As String Implements IViewModelStringsService.ErrorEditPin
		Get
			Return "Fehler beim bearbeiten des Pins"
		End Get
	End Property

	ReadOnly Property NewPin As String Implements IViewModelStringsService.NewPin
		Get
			' The New* captions agree with the gender of their noun: "Neuer" for masculine (Pin,
			' Bucket, Ordner), "Neue" for feminine (Liste, Aufgabe, Notiz), "Neues" for neuter
			' (Event, Team, Bucket Set). A new caption has to follow the same rule.
			Return "Neuer Pin"
		End Get
	End Property

	ReadOnly Property ErrorLoadingTemplateFolders As String Implements IViewModelStringsService.ErrorLoadingTemplateFolders
		Get
			' "Vorlagen Ordner" is two words separated by a space. ErrorLoadingTemplates, just
			' below, uses only "Vorlagen", so the two texts can be told apart by the second word.
			Return "Fehler beim laden der Vorlagen Ordner"
		End Get
	End Property

	ReadOnly Property ErrorLoadingTemplates As String Implements IViewModelStringsService.ErrorLoadingTemplates
		Get
			Return "Fehler beim laden der Vorlagen"
		End Get
	End Property

	ReadOnly Property ErrorSavingTemplate As String Implements IViewModelStringsService.ErrorSavingTemplate
		Get
			Return "Fehler beim speichern der Vorlage"
		End Get
	End Property

	ReadOnly Property ErrorOpenPinLink As String Implements IViewModelStringsService.ErrorOpenPinLink
		Get
			Return "Fehler beim öffnen des Pin-Links"
		End Get
	End Property

	ReadOnly Property ErrorLoadingFolders As String Implements IViewModelStringsService.ErrorLoadingFolders
		Get
			Return "Fehler beim Laden der Ordner"
		End Get
	End Property

	ReadOnly Property ErrorLoadingProjectLinks As String Implements IViewModelStringsService.ErrorLoadingProjectLinks
		Get
			' The text speaks of project data, "Projektdaten", and does not mention links. A
			' search of the German texts for "Link" finds ErrorOpenPinLink and ErrorLoadingLinks
			' but not this one.
			Return "Fehler beim Laden der Projektdaten"
		End Get
	End Property

	ReadOnly Property ErrorEditTask As String Implements IViewModelStringsService.ErrorEditTask
		Get
			Return "Fehler beim bearbeiten der Aufgabe"
		End Get
	End Property

	ReadOnly Property ErrorLoadingMeetings As String Implements IViewModelStringsService.ErrorLoadingMeetings
		Get
			' The text uses the German "Termine" for meetings. NewMeeting and
			' ErrorLoadingMeetingData use the loanword "Meeting", so both words appear for the
			' same kind of object.
			Return "Fehler beim Laden der Termine"
		End Get
	End Property

	ReadOnly Property ErrorLoadingTemplate As String Implements IViewModelStringsService.ErrorLoadingTemplate
		Get
			Return "Fehler beim Laden der Vorlage"
		End Get
	End Property

	ReadOnly Property NoAddressLongName As String Implements IViewModelStringsService.NoAddressLongName
		Get
			' This value also carries its noun. "Adresse" is feminine, hence "Keine", while
			' NoContext and NoFolder use "Kein" before their masculine nouns.
			Return "Keine Adresse"
		End Get
	End Property

	ReadOnly Property ErrorCreatingBucketSet As String Implements IViewModelStringsService.ErrorCreatingBucketSet
		Get
			' "Set" is neuter and takes the genitive "-s", giving "des Bucket Sets". The two-word
			' compound keeps the space that the other bucket-set texts use.
			Return "Fehler beim erstellen des Bucket Sets"
		End Get
	End Property

	ReadOnly Property ErrorCreatingBucket As String Implements IViewModelStringsService.ErrorCreatingBucket
		Get
			Return "Fehler beim erstellen des Buckets"
		End Get
	End Property

	ReadOnly Property ErrorLoadingBucketSets As String Implements IViewModelStringsService.ErrorLoadingBucketSets
		Get
			Return "Fehler beim laden der Bucket Sets"
		End Get
	End Property

	ReadOnly Property ErrorLoadingBuckets As String Implements IViewModelStringsService.ErrorLoadingBuckets
		Get
			Return "Fehler beim laden der Buckets"
		End Get
	End Property

	ReadOnly Property ErrorSavingBuckets As String Implements IViewModelStringsService.ErrorSavingBuckets
		Get
			Return "Fehler beim speichern der Buckets"
		End Get
	End Property

	ReadOnly Property ErrorDeletingBucketSet As String Implements IViewModelStringsService.ErrorDeletingBucketSet
		Get
			Return "Fehler beim löschen des Bucket Sets"
		End Get
	End Property

	ReadOnly Property ErrorDeletingBucket As String Implements IViewModelStringsService.ErrorDeletingBucket
		Get
			Return "Fehler beim löschen des Buckets"
		End Get
	End Property

	ReadOnly Property NewBucket As String Implements IViewModelStringsService.NewBucket
		Get
			Return "Neuer Bucket"
		End Get
	End Property

	ReadOnly Property NewBucketSet As String Implements IViewModelStringsService.NewBucketSet
		Get
			' A German compound takes the gender of its last noun. "Bucket Set" is therefore
			' neuter ("Neues"), even though "Bucket" on its own is masculine ("Neuer Bucket"). The
			' "Bucket-Set" spelled with a hyphen in the duplicate messages names the same thing.
			Return "Neues Bucket Set"
		End Get
	End Property

	ReadOnly Property ErrorExecuteCommand As String Implements IViewModelStringsService.ErrorExecuteCommand
		Get
			' "Command" is inflected like a neuter noun, "des Commands". The text names no
			' particular command, so it reads the same for any failed execution.
			Return "Fehler beim ausführen des Commands"
		End Get
	End Property

	ReadOnly Property ErrorLoadingMyDayAppointments As String Implements IViewModelStringsService.ErrorLoadingMyDayAppointments
		Get
			' The text says "heutigen Termine", today's appointments, and does not mention the
			' MyDay area. ReportProgressLoadingMyDayAppointments, in contrast, says
			' "MyDay-Termine".
			Return "Fehler beim laden der heutigen Termine"
		End Get
	End Property

	''' <summary>
	''' Singular and plural are separate properties, and this class does not choose between them.
	''' The same holds for Week/Weeks, Month/Months, Minute/Minutes and Hour/Hours.
	''' </summary>
	ReadOnly Property Day As String Implements IViewModelStringsService.Day
		Get
			Return "Tag"
		End Get
	End Property

	ReadOnly Property Days As String Implements IViewModelStringsService.Days
		Get
			' In German, 1 takes the singular and 0 or any larger count takes the plural: "1 Tag",
			' "0 Tage", "3 Tage". The caller has to read Day or Days by that rule, and the same
			' applies to each of the other unit pairs.
			Return "Tage"
		End Get
	End Property

	ReadOnly Property Week As String Implements IViewModelStringsService.Week
		Get
			Return "Woche"
		End Get
	End Property

	ReadOnly Property Weeks As String Implements IViewModelStringsService.Weeks
		Get
			Return "Wochen"
		End Get
	End Property

	ReadOnly Property Month As String Implements IViewModelStringsService.Month
		Get
			Return "Monat"
		End Get
	End Property

	ReadOnly Property Months As String Implements IViewModelStringsService.Months
		Get
			Return "Monate"
		End Get
	End Property

	ReadOnly Property ErrorBucketLinkAlreadyExist As String Implements IViewModelStringsService.ErrorBucketLinkAlreadyExist
		Get
			' Both bucket conflict messages are complete sentences with no placeholder, so neither
			' names the conflicting bucket. This one covers the same bucket twice in a set;
			' ErrorBucketDoubleSort covers two buckets sharing one sort id.
			Return "Der Bucket ist im aktuellen Bucket-Set bereits vorhanden"
		End Get
	End Property

	ReadOnly Property ErrorBucketDoubleSort As String Implements IViewModelStringsService.ErrorBucketDoubleSort
		Get
			Return "Im Bucket-Set ist bereits ein Bucket mit der Selben Sort-ID vorhanden"
		End Get
	End Property

	ReadOnly Property ErrorLoadingProtocols As String Implements IViewModelStringsService.ErrorLoadingProtocols
		Get
			Return "Fehler beim laden der Protokolle"
		End Get
	End Property

	ReadOnly Property ErrorLoadingDocuments As String Implements IViewModelStringsService.ErrorLoadingDocuments
		Get
			Return "Fehler beim laden der Dokumente"
		End Get
	End Property

	ReadOnly Property ErrorLoadingTaskContext As String Implements IViewModelStringsService.ErrorLoadingTaskContext
		Get
			Return "Fehler beim laden der Task-Kontexte"
		End Get
	End Property

	ReadOnly Property ErrorShowingFile As String Implements IViewModelStringsService.ErrorShowingFile
		Get
			Return "Fehler beim anzeigen der Datei"
		End Get
	End Property

	ReadOnly Property ErrorLoadingStickers As String Implements IViewModelStringsService.ErrorLoadingStickers
		Get
			Return "Fehler beim Laden der Sticker"
		End Get
	End Property

	ReadOnly Property ErrorCreatingDocument As String Implements IViewModelStringsService.ErrorCreatingDocument
		Get
			Return "Fehler beim erstellen des Dokuments"
		End Get
	End Property

	ReadOnly Property ErrorLoadingSettings As String Implements IViewModelStringsService.ErrorLoadingSettings
		Get
			Return "Fehler beim laden der Einstellungen"
		End Get
	End Property

	ReadOnly Property ErrorSavingDocuments As String Implements IViewModelStringsService.ErrorSavingDocuments
		Get
			Return "Fehler beim speichern der Dokumente"
		End Get
	End Property

	ReadOnly Property ErrorAddingDocument As String Implements IViewModelStringsService.ErrorAddingDocument
		Get
			' The text speaks of a file, "der Datei", while ErrorCreatingDocument and
			' ErrorDeletingDocument speak of a document, "des Dokuments". The document messages
			' switch between these two nouns.
			Return "Fehler beim hinzufügen der Datei"
		End Get
	End Property

	''' <summary>
	''' Both placeholders receive Environment.NewLine, and each is followed directly by the line
	''' break stored in the literal. That gives two breaks in a row, so the user sees an empty line
	''' between each pair of sentences. The first break comes right after the comma of the opening
	''' sentence.
	''' </summary>
	ReadOnly Property ErrorWhileFileCopyProcess As String Implements IViewModelStringsService.ErrorWhileFileCopyProcess
		Get
			' The literal spans three source lines, so the text carries the inserted
			' Environment.NewLine plus the source file's own line break and the leading tabs or
			' spaces of the next source line. Reindenting or reformatting these lines changes the
			' message the user sees.
			Return String.Format("Fehler beim kopieren einiger Datei(en),{0}
                 möglicherweise ist eine angegebene Datei bereits vorhanden oder auf das angegebene Verzeichniss kann nicht zugegriffen werden.{1}
                 Die betroffenen Dateien wurden nicht gespeichert und wurden aus der Auswahl entfernt.", Environment.NewLine, Environment.NewLine)
		End Get
	End Property

	''' <summary>
	''' Masculine form. NoneNeutral below is the neuter form; pick the one that agrees with the noun
	''' it stands for.
	''' </summary>
	ReadOnly Property None As String Implements IViewModelStringsService.None
		Get
			Return "Keiner"
		End Get
	End Property

	''' <summary>
	''' Neuter form, the counterpart of the masculine None above.
	''' </summary>
	ReadOnly Property NoneNeutral As String Implements IViewModelStringsService.NoneNeutral
		Get
			Return "Keins"
		End Get
	End Property

	ReadOnly Property ErrorLoadingNotifications As String Implements IViewModelStringsService.ErrorLoadingNotifications
		Get
			Return "Fehler beim laden der Benachrichtigungen"
		End Get
	End Property

	ReadOnly Property ErrorLoadingReminder As String Implements IViewModelStringsService.ErrorLoadingReminder
		Get
			' Singular, "der Erinnerung". ErrorSavingReminding uses the same noun, so the load and
			' save messages name the same object.
			Return "Fehler beim Laden der Erinnerung"
		End Get
	End Property

	ReadOnly Property ErrorSettingTaskState As String Implements IViewModelStringsService.ErrorSettingTaskState
		Get
			Return "Fehler beim Setzen des Aufgabenstatus"
		End Get
	End Property

	ReadOnly Property ErrorLoadingFeeds As String Implements IViewModelStringsService.ErrorLoadingFeeds
		Get
			Return "Fehler beim Laden der Feeds"
		End Get
	End Property

	''' <summary>
	''' Singular counterpart of Minutes. The choice by count is left to whoever reads these values.
	''' </summary>
	ReadOnly Property Minute As String Implements IViewModelStringsService.Minute
		Get
			Return "Minute"
		End Get
	End Property

	ReadOnly Property Minutes As String Implements IViewModelStringsService.Minutes
		Get
			Return "Minuten"
		End Get
	End Property

	ReadOnly Property Hour As String Implements IViewModelStringsService.Hour
		Get
			' "Stunde" and "Minute" are the feminine singulars, and the plurals add "-n". For a
			' duration such as "1 Stunde 30 Minuten", the caller reads Hour and Minutes
			' separately, one for each count.
			Return "Stunde"
		End Get
	End Property

	ReadOnly Property Hours As String Implements IViewModelStringsService.Hours
		Get
			Return "Stunden"
		End Get
	End Property

	ReadOnly Property NoTime As String Implements IViewModelStringsService.NoTime
		Get
			' The text speaks of a length of time, "Dauer", not a point in time. "Dauer" is
			' feminine, hence "Keine", matching the agreement rule used for the other No* values.
			Return "Keine Dauer"
		End Get
	End Property

	ReadOnly Property ErrorCreatingSimpleList As String Implements IViewModelStringsService.ErrorCreatingSimpleList
		Get
			' The Simple List messages keep the English "Simple List" inside the German text. The
			' New* captions for the same objects drop it: "Neue Liste" and "Neuer Eintrag".
			Return "Fehler beim erstellen der Simple List"
		End Get
	End Property

	ReadOnly Property ErrorCreatingSimpleListItem As String Implements IViewModelStringsService.ErrorCreatingSimpleListItem
		Get
			Return "Fehler beim erstellen des Simple List Eintrags"
		End Get
	End Property

	ReadOnly Property ErrorLoadingSimpleLists As String Implements IViewModelStringsService.ErrorLoadingSimpleLists
		Get
			Return "Fehler beim laden der Simple Lists"
		End Get
	End Property

	ReadOnly Property ErrorLoadingSimpleListItems As String Implements IViewModelStringsService.ErrorLoadingSimpleListItems
		Get
			Return "Fehler beim laden der Simple List Einträge"
		End Get
	End Property

	ReadOnly Property ErrorSavingSimpleList As String Implements IViewModelStringsService.ErrorSavingSimpleList
		Get
			Return "Fehler beim speichern der Simple List"
		End Get
	End Property

	ReadOnly Property NewSimpleList As String Implements IViewModelStringsService.NewSimpleList
		Get
			Return "Neue Liste"
		End Get
	End Property

	ReadOnly Property NewSimpleListItem As String Implements IViewModelStringsService.NewSimpleListItem
		Get
			' NewTreeListItem returns the same "Neuer Eintrag". A new item of either list kind
			' therefore gets an identical default caption, and the text alone cannot show which
			' kind of list it belongs to.
			Return "Neuer Eintrag"
		End Get
	End Property

	ReadOnly Property ErrorCreatingReceivers As String Implements IViewModelStringsService.ErrorCreatingReceivers
		Get
			Return "Fehler beim Erstllen der Empfänger"
		End Get
	End Property

	ReadOnly Property NoCustomerAssigned As String Implements IViewModelStringsService.NoCustomerAssigned
		Get
			' The No*Assigned texts are complete phrases ending in "zugewiesen", unlike the bare
			' "-/-" of NotAssigned. They use "Kein" before the masculine or neuter nouns Kunde,
			' Projekt, Event and Meeting, and "Keine" before the feminine Aufgabe.
			Return "Kein Kunde zugewiesen"
		End Get
	End Property

	ReadOnly Property NoCustomerProjectAssigned As String Implements IViewModelStringsService.NoCustomerProjectAssigned
		Get
			Return "Kein Projekt zugewiesen"
		End Get
	End Property

	ReadOnly Property NoEventAssigned As String Implements IViewModelStringsService.NoEventAssigned
		Get
			Return "Kein Event zugewiesen"
		End Get
	End Property

	ReadOnly Property NoMeetingAssigned As String Implements IViewModelStringsService.NoMeetingAssigned
		Get
			Return "Kein Meeting zugewiesen"
		End Get
	End Property

	ReadOnly Property NoTaskAssigned As String Implements IViewModelStringsService.NoTaskAssigned
		Get
			Return "Keine Aufgabe zugewiesen"
		End Get
	End Property

	ReadOnly Property AllEmploymentGroups As String Implements IViewModelStringsService.AllEmploymentGroups
		Get
			Return "Alle"
		End Get
	End Property

	ReadOnly Property ErrorLoadingNote As String Implements IViewModelStringsService.ErrorLoadingNote
		Get
			' Singular "der Notiz". ErrorLoadingNotes uses the plural "der Notizen", and both take
			' "der" because "Notiz" is feminine and the genitive plural shares that article.
			Return "Fehler beim Laden der Notiz"
		End Get
	End Property

	ReadOnly Property ErrorMovingTask As String Implements IViewModelStringsService.ErrorMovingTask
		Get
			Return "Fehle beim verschieben der Aufgabe"
		End Get
	End Property

	ReadOnly Property ErrorAddingParticipant As String Implements IViewModelStringsService.ErrorAddingParticipant
		Get
			Return "Fehler beim hinzufügen des Teilnehmers"
		End Get
	End Property

	ReadOnly Property ErrorAddingEventEditor As String Implements IViewModelStringsService.ErrorAddingEventEditor
		Get
			' The singular and plural editor messages differ only in the article and the genitive
			' "-s": "des Bearbeiters" against "der Bearbeiter". The noun itself has the same
			' plural form, so those two markers are the only way to tell them apart.
			Return "Fehler beim Hinzufügen des Bearbeiters"
		End Get
	End Property

	ReadOnly Property ErrorAddingEventEditors As String Implements IViewModelStringsService.ErrorAddingEventEditors
		Get
			Return "Fehler beim Hinzufügen der Bearbeiter"
		End Get
	End Property

	ReadOnly Property ErrorLoadingEvent As String Implements IViewModelStringsService.ErrorLoadingEvent
		Get
			' "Event" is neuter, so the singular is "des Events" here and the plural "der Events"
			' below. NewEvent's "Neues Event" agrees with the same gender.
			Return "Fehler beim Laden des Events"
		End Get
	End Property

	ReadOnly Property ErrorLoadingEvents As String Implements IViewModelStringsService.ErrorLoadingEvents
		Get
			Return "Fehler beim Laden der Events"
		End Get
	End Property

	ReadOnly Property NewEvent As String Implements IViewModelStringsService.NewEvent
		Get
			Return "Neues Event"
		End Get
	End Property

	ReadOnly Property NewCustomerProject As String Implements IViewModelStringsService.NewCustomerProject
		Get
			' "Kundenprojekt" takes its gender from "Projekt", which is neuter, hence "Neues".
			' NoCustomerProjectAssigned drops the "Kunden" part and says only "Projekt".
			Return "Neues Kundenprojekt"
		End Get
	End Property

	ReadOnly Property ErrorSavingProjects As String Implements IViewModelStringsService.ErrorSavingProjects
		Get
			Return "Fehler beim speichern der Projekte"
		End Get
	End Property

	ReadOnly Property PrintError As String Implements IViewModelStringsService.PrintError
		Get
			' Names no object. The same text serves any failed print, and the member name keeps
			' "Error" at the end rather than the start.
			Return "Fehler beim drucken"
		End Get
	End Property

	ReadOnly Property ErrorLoadingAbsences As String Implements IViewModelStringsService.ErrorLoadingAbsences
		Get
			Return "Fehler beim laden der Fehlzeiten"
		End Get
	End Property

	ReadOnly Property NoProjectWithThisFilterdefinition As String Implements IViewModelStringsService.NoProjectWithThisFilterdefinition
		Get
			' A complete sentence ending in "!". It reports an empty filter result, so it differs
			' from the short "Kein ..." captions around it even though it also begins with "Kein".
			Return "Kein Projekt mit diesen Filtern gefunden!"
		End Get
	End Property

	ReadOnly Property NoFolder As String Implements IViewModelStringsService.NoFolder
		Get
			Return "Kein Ordner"
		End Get
	End Property

	ReadOnly Property ErrorLoadingUserSettings As String Implements IViewModelStringsService.ErrorLoadingUserSettings
		Get
			Return "Fehler beim laden der Nutzereinstellungen"
		End Get
	End Property

	ReadOnly Property ErrorSavingUserSettings As String Implements IViewModelStringsService.ErrorSavingUserSettings
		Get
			Return "Fehler beim speichern der Nutzereinstellungen"
		End Get
	End Property

	ReadOnly Property ErrorLoadingBusinesses As String Implements IViewModelStringsService.ErrorLoadingBusinesses
		Get
			Return "Fehler beim laden der Betriebe"
		End Get
	End Property

	ReadOnly Property ErrorLoadingTimes As String Implements IViewModelStringsService.ErrorLoadingTimes
		Get
			Return "Fehler beim laden der Zeiten"
		End Get
	End Property

	ReadOnly Property ErrorChangingTimes As String Implements IViewModelStringsService.ErrorChangingTimes
		Get
			Return "Fehler beim ändern der Zeiten"
		End Get
	End Property

	ReadOnly Property ErrorRecalculatingSettlements As String Implements IViewModelStringsService.ErrorRecalculatingSettlements
		Get
			' "Neuberechnen" is a single verbal noun. "Abrechnung" is singular and feminine, hence
			' "der Abrechnung", even though the member name is plural.
			Return "Fehler beim Neuberechnen der Abrechnung"
		End Get
	End Property

	ReadOnly Property ErrorMergingDocument As String Implements IViewModelStringsService.ErrorMergingDocument
		Get
			Return "Fehler beim Mergen des Dokuments"
		End Get
	End Property

	ReadOnly Property ErrorSearchingCustomers As String Implements IViewModelStringsService.ErrorSearchingCustomers
		Get
			Return "Fehler beim Suchen der Kunden"
		End Get
	End Property

	ReadOnly Property ErrorAddingTags As String Implements IViewModelStringsService.ErrorAddingTags
		Get
			Return "Fehler beim Hinzufügen der Tags"
		End Get
	End Property

	ReadOnly Property ErrorCreatingTag As String Implements IViewModelStringsService.ErrorCreatingTag
		Get
			Return "Fehler beim Erstellen des Tags"
		End Get
	End Property

	ReadOnly Property CantAddDocumentBecauseNoBasefoldersAvailable As String Implements IViewModelStringsService.CantAddDocumentBecauseNoBasefoldersAvailable
		Get
			' A complete sentence with a full stop. It states both the refusal and its cause, that
			' no base folders are available, so no other text is needed alongside it.
			Return "Es können keine Dokumente hinzugefügt werden, da keine Basisordner verfügbar sind."
		End Get
	End Property

	ReadOnly Property NotAvailable As String Implements IViewModelStringsService.NotAvailable
		Get
			Return "Nicht verfügbar"
		End Get
	End Property

	ReadOnly Property NotOrWrongAssigned As String Implements IViewModelStringsService.NotOrWrongAssigned
		Get
			' The slash joins two cases, not assigned and wrongly assigned, into one caption.
			' NotAvailable above is a separate state with its own text, "Nicht verfügbar".
			Return "Nicht/falsch zugewiesen"
		End Get
	End Property

	ReadOnly Property ErrorAdaptingPerformances As String Implements IViewModelStringsService.ErrorAdaptingPerformances
		Get
			Return "Fehler beim Übernehmen der Leistungen"
		End Get
	End Property

	ReadOnly Property ErrorLoadingNotes As String Implements IViewModelStringsService.ErrorLoadingNotes
		Get
			Return "Fehler beim laden der Notizen"
		End Get
	End Property

	ReadOnly Property ErrorSavingNotes As String Implements IViewModelStringsService.ErrorSavingNotes
		Get
			Return "Fehler beim speichern der Notizen"
		End Get
	End Property

	''' <summary>
	''' The trailing colon and space are part of the value, so text appended to it sits one space
	''' after the colon. Trimming the value would join the two.
	''' </summary>
	ReadOnly Property StateChangedTo As String Implements IViewModelStringsService.StateChangedTo
		Get
			Return "Status gewechselt zu: "
		End Get
	End Property

	ReadOnly Property ErrorLoadingDepartments As String Implements IViewModelStringsService.ErrorLoadingDepartments
		Get
			Return "Fehler beim laden der Abteilungen"
		End Get
	End Property

	ReadOnly Property ErrorLoadingAssignments As String Implements IViewModelStringsService.ErrorLoadingAssignments
		Get
			Return "Fehler beim laden der Zuordnungen"
		End Get
	End Property

	ReadOnly Property ErrorLoadingParticipants As String Implements IViewModelStringsService.ErrorLoadingParticipants
		Get
			Return "Fehler beim laden der Teilnehmer"
		End Get
	End Property

	ReadOnly Property ErrorLoadingSprints As String Implements IViewModelStringsService.ErrorLoadingSprints
		Get
			Return "Fehler beim laden der Sprints"
		End Get
	End Property

	ReadOnly Property NewNote As String Implements IViewModelStringsService.NewNote
		Get
			Return "Neue Notiz"
		End Get
	End Property

	ReadOnly Property ErrorLoadingServiceTripData As String Implements IViewModelStringsService.ErrorLoadingServiceTripData
		Get
			' Uses the hyphenated compound "Dienstfahrt-Daten". NewServiceTrip's "Neue
			' Dienstfahrt" takes the feminine form of the same noun.
			Return "Fehler beim laden der Dienstfahrt-Daten"
		End Get
	End Property

	ReadOnly Property ErrorLoadingServiceTrips As String Implements IViewModelStringsService.ErrorLoadingServiceTrips
		Get
			Return "Fehler beim laden der Dienstfahrten"
		End Get
	End Property

	ReadOnly Property NewServiceTrip As String Implements IViewModelStringsService.NewServiceTrip
		Get
			Return "Neue Dienstfahrt"
		End Get
	End Property

	ReadOnly Property AddressIncorrect As String Implements IViewModelStringsService.AddressIncorrect
		Get
			' A full sentence with no closing punctuation. It reports an invalid address as such,
			' not a failed operation, so it does not begin with "Fehler beim".
			Return "Die angegebene Adresse ist ungültig"
		End Get
	End Property

	ReadOnly Property ErrorLoadingAddress As String Implements IViewModelStringsService.ErrorLoadingAddress
		Get
			Return "Fehler beim laden der Addresse"
		End Get
	End Property

	ReadOnly Property SelectEmployment As String Implements IViewModelStringsService.SelectEmployment
		Get
			' Worded as an instruction, "choose an employee", not an error. The noun "Mitarbeiter"
			' is the same one used by Employment and NoEmploymentLongName.
			Return "Mitarbeiter auswählen"
		End Get
	End Property

	ReadOnly Property ErrorExportingData As String Implements IViewModelStringsService.ErrorExportingData
		Get
			Return "Fehler beim Exportieren der Daten"
		End Get
	End Property

	ReadOnly Property NewTask As String Implements IViewModelStringsService.NewTask
		Get
			Return "Neue Aufgabe"
		End Get
	End Property

	ReadOnly Property ErrorLoadingSmartViews As String Implements IViewModelStringsService.ErrorLoadingSmartViews
		Get
			Return "Fehler beim laden der SmartViews"
		End Get
	End Property

	ReadOnly Property NewProtocol As String Implements IViewModelStringsService.NewProtocol
		Get
			' "Eintrag" is masculine, hence "Neuer". The caption names a protocol entry, while
			' ErrorLoadingProtocols names the protocols themselves.
			Return "Neuer Protokolleintrag"
		End Get
	End Property

	ReadOnly Property ErrorLoadingContactWays As String Implements IViewModelStringsService.ErrorLoadingContactWays
		Get
			Return "Fehler beim Laden der Kontaktwege"
		End Get
	End Property

	ReadOnly Property Vacations As String Implements IViewModelStringsService.Vacations
		Get
			' A plural with no singular counterpart in this class, unlike the Day/Days and
			' Hour/Hours pairs. A caller that needs the singular has no property to read it from.
			Return "Urlaube"
		End Get
	End Property

	ReadOnly Property ErrorLoadingLocations As String Implements IViewModelStringsService.ErrorLoadingLocations
		Get
			Return "Fehler beim Laden der Locations"
		End Get
	End Property

	ReadOnly Property ErrorLoadingLinks As String Implements IViewModelStringsService.ErrorLoadingLinks
		Get
			Return "Fehler beim laden der Links"
		End Get
	End Property

	ReadOnly Property ErrorLoadingRooms As String Implements IViewModelStringsService.ErrorLoadingRooms
		Get
			Return "Fehler beim Laden der Räume"
		End Get
	End Property

	ReadOnly Property UserEmploymentPlaceholder As String Implements IViewModelStringsService.UserEmploymentPlaceholder
		Get
			' The text is fixed and contains no user name. Any actual name has to be filled in by
			' the caller, because nothing in this getter reads one.
			Return "Angemeldeter Benutzer"
		End Get
	End Property

	ReadOnly Property ErrorLoadingRoomConditions As String Implements IViewModelStringsService.ErrorLoadingRoomConditions
		Get
			Return "Fehler beim Laden der Raumkonditionen"
		End Get
	End Property

	ReadOnly Property NewSeatingPlan As String Implements IViewModelStringsService.NewSeatingPlan
		Get
			' "Tischplan" is masculine, hence "Neuer". The plural in ErrorLoadingSeatingPlans adds
			' an umlaut, "Tischpläne", so a search for the singular spelling will not find the
			' plural.
			Return "Neuer Tischplan"
		End Get
	End Property

	ReadOnly Property ErrorLoadingSeatingPlans As String Implements IViewModelStringsService.ErrorLoadingSeatingPlans
		Get
			Return "Fehler beim Laden der Tischpläne"
		End Get
	End Property

	ReadOnly Property AllRooms As String Implements IViewModelStringsService.AllRooms
		Get
			' The only All* value that names its noun. AllBusinesses, AllDepartments,
			' AllEmploymentGroups, AllActivities, AllWorkplaces, AllCategories, AllGroups and
			' AllCompanies all return the bare "Alle".
			Return "Alle Räume"
		End Get
	End Property

	ReadOnly Property ErrorLoadingReservation As String Implements IViewModelStringsService.ErrorLoadingReservation
		Get
			Return "Fehler beim Laden der Reservierung"
		End Get
	End Property

	ReadOnly Property NoContext As String Implements IViewModelStringsService.NoContext
		Get
			Return "Kein Kontext"
		End Get
	End Property

	ReadOnly Property ErrorCreatingRoomReservation As String Implements IViewModelStringsService.ErrorCreatingRoomReservation
		Get
			Return "Fehler beim Erstellen der Raumreservierung"
		End Get
	End Property

	ReadOnly Property NewMeeting As String Implements IViewModelStringsService.NewMeeting
		Get
			Return "Neues Meeting"
		End Get
	End Property

	ReadOnly Property ErrorLoadingTreeLists As String Implements IViewModelStringsService.ErrorLoadingTreeLists
		Get
			Return "Fehler beim laden der Tree-Listen"
		End Get
	End Property

	ReadOnly Property NewTreeList As String Implements IViewModelStringsService.NewTreeList
		Get
			Return "Neue Tree-Liste"
		End Get
	End Property

	ReadOnly Property NewTreeListItem As String Implements IViewModelStringsService.NewTreeListItem
		Get
			' Same value as NewSimpleListItem. Because the two are separate properties, the
			' tree-list caption can change without affecting the simple-list one.
			Return "Neuer Eintrag"
		End Get
	End Property

	ReadOnly Property ErrorLoadingEventDemands As String Implements IViewModelStringsService.ErrorLoadingEventDemands
		Get
			Return "Fehler beim Laden der Bedarfe"
		End Get
	End Property

	ReadOnly Property ErrorLoadingFilters As String Implements IViewModelStringsService.ErrorLoadingFilters
		Get
			Return "Fehler beim Laden der Filter"
		End Get
	End Property

	ReadOnly Property ErrorSettingTimescale As String Implements IViewModelStringsService.ErrorSettingTimescale
		Get
			' The text uses "Zeitspanne", while the Timespan property returns "Zeitraum". Two
			' German words stand for similar English names, so renaming one does not update the
			' other.
			Return "Fehler beim Setzen der Zeitspanne"
		End Get
	End Property

	ReadOnly Property ErrorLoadingWishes As String Implements IViewModelStringsService.ErrorLoadingWishes
		Get
			Return "Fehler beim Laden der Wünsche"
		End Get
	End Property

	ReadOnly Property ErrorLoadingWishtypes As String Implements IViewModelStringsService.ErrorLoadingWishtypes
		Get
			Return "Fehler beim Laden der Wunschtypen"
		End Get
	End Property

	ReadOnly Property NewReservation As String Implements IViewModelStringsService.NewReservation
		Get
			Return "Neue Reservierung"
		End Get
	End Property

	''' <summary>
	''' Declared Private, so it cannot be read through a GermanStringsService reference. It can be
	''' reached only through IViewModelStringsService, unlike the members around it, which are
	''' Public by default.
	''' </summary>
	Private ReadOnly Property ErrorLoadingReservations As String Implements IViewModelStringsService.ErrorLoadingReservations
		Get
			Return "Fehler beim Laden der Reservierungen"
		End Get
	End Property

	ReadOnly Property ErrorSavingPlans As String Implements IViewModelStringsService.ErrorSavingPlans
		Get
			' Plural "der Pläne". ErrorLoadingPlans says "Planeinsätze", plan assignments, so the
			' saving and loading plan messages name different nouns.
			Return "Fehler beim Speichern der Pläne"
		End Get
	End Property

	ReadOnly Property ErrorCheckingIfPlanIsDeletable As String Implements IViewModelStringsService.ErrorCheckingIfPlanIsDeletable
		Get
			' "Löschbarkeit" means deletability. ErrorCheckingIfMainGroupIsDeletable uses the same
			' noun with "Prüfen" instead of "Überprüfen".
			Return "Fehler beim Überprüfen der Löschbarkeit des Plans"
		End Get
	End Property

	ReadOnly Property LoadingSmartViews As String Implements IViewModelStringsService.LoadingSmartViews
		Get
			Return "Lade SmartViews"
		End Get
	End Property

	ReadOnly Property LoadingTasks As String Implements IViewModelStringsService.LoadingTasks
		Get
			' Differs from ReportProgressLoadingTasks only by the missing "..." at the end. A text
			' comparison between the two therefore never matches, even though the words are the
			' same.
			Return "Lade Aufgaben"
		End Get
	End Property

	ReadOnly Property LoadingLinks As String Implements IViewModelStringsService.LoadingLinks
		Get
			' The text says "verbundene Daten", connected data, not links. Like the other Loading*
			' values it has no closing ellipsis.
			Return "Lade verbundene Daten"
		End Get
	End Property

	ReadOnly Property Budget As String Implements IViewModelStringsService.Budget
		Get
			Return "Budget"
		End Get
	End Property

	ReadOnly Property Actual As String Implements IViewModelStringsService.Actual
		Get
			' "Ist" is the German term for actual figures, set against budget or plan figures.
			' Budget and Plan keep the same spelling in German as their member names.
			Return "Ist"
		End Get
	End Property

	ReadOnly Property Plan As String Implements IViewModelStringsService.Plan
		Get
			Return "Plan"
		End Get
	End Property

	ReadOnly Property ErrorLoadingAgenda As String Implements IViewModelStringsService.ErrorLoadingAgenda
		Get
			Return "Fehler beim Laden der Agenda"
		End Get
	End Property

	ReadOnly Property NewAgendaTop As String Implements IViewModelStringsService.NewAgendaTop
		Get
			Return "Neues Top"
		End Get
	End Property

	ReadOnly Property ErrorLoadingEventFunctions As String Implements IViewModelStringsService.ErrorLoadingEventFunctions
		Get
			Return "Fehler beim Laden der Functions"
		End Get
	End Property

	ReadOnly Property DeleteEventSubFunctionsTitle As String Implements IViewModelStringsService.DeleteEventSubFunctionsTitle
		Get
			' Title and question come as a pair: a short title ending in "?" and a full question
			' below it. SaveUnsavedDataTitle with SaveUnsavedDataMessage, and
			' RemoveEmploymentTitle with RemoveEmploymentText, follow the same pairing.
			Return "Unterfunctions löschen?"
		End Get
	End Property

	ReadOnly Property DeleteEventSubFunctions As String Implements IViewModelStringsService.DeleteEventSubFunctions
		Get
			Return "Sollen untergeordnete Functions auch gelöscht werden?"
		End Get
	End Property

	ReadOnly Property NewEventFunction As String Implements IViewModelStringsService.NewEventFunction
		Get
			Return "Neue Function"
		End Get
	End Property

	ReadOnly Property ErrorCreatingPlan As String Implements IViewModelStringsService.ErrorCreatingPlan
		Get
			Return "Fehler beim Erstellen des Plans"
		End Get
	End Property

	ReadOnly Property ErrorLoadingPlan As String Implements IViewModelStringsService.ErrorLoadingPlan
		Get
			Return "Fehler beim Laden des Plans"
		End Get
	End Property

	ReadOnly Property AllActivities As String Implements IViewModelStringsService.AllActivities
		Get
			Return "Alle"
		End Get
	End Property

	ReadOnly Property AllWorkplaces As String Implements IViewModelStringsService.AllWorkplaces
		Get
			Return "Alle"
		End Get
	End Property

	ReadOnly Property ErrorCopyingTemplate As String Implements IViewModelStringsService.ErrorCopyingTemplate
		Get
			Return "Fehler beim Kopieren der Vorlage"
		End Get
	End Property

	ReadOnly Property FirstName As String Implements IViewModelStringsService.FirstName
		Get
			Return "Vorname"
		End Get
	End Property

	ReadOnly Property LastName As String Implements IViewModelStringsService.LastName
		Get
			Return "Nachname"
		End Get
	End Property

	ReadOnly Property ErrorLoadingContacts As String Implements IViewModelStringsService.ErrorLoadingContacts
		Get
			' "Ansprechpartner" names contact persons. ErrorCreatingContact and the other contact
			' messages below use "Kontaktweg", a contact channel, so "Contact" in the member names
			' maps to two different German nouns.
			Return "Fehler beim Laden der Ansprechpartner"
		End Get
	End Property

	ReadOnly Property ErrorLoadingWorktimes As String Implements IViewModelStringsService.ErrorLoadingWorktimes
		Get
			Return "Fehler beim laden der Arbeitszeiten"
		End Get
	End Property

	ReadOnly Property ErrorAddingWorktime As String Implements IViewModelStringsService.ErrorAddingWorktime
		Get
			Return "Fehler beim hinzufügen der Arbeitszeit"
		End Get
	End Property

	ReadOnly Property ErrorCreatingCustomer As String Implements IViewModelStringsService.ErrorCreatingCustomer
		Get
			Return "Fehler beim Erstellen des Kunden"
		End Get
	End Property

	ReadOnly Property ErrorLoadingCustomer As String Implements IViewModelStringsService.ErrorLoadingCustomer
		Get
			Return "Fehler beim Laden des Kunden"
		End Get
	End Property

	ReadOnly Property MainAddress As String Implements IViewModelStringsService.MainAddress
		Get
			Return "Hauptadresse"
		End Get
	End Property

	ReadOnly Property NewAddress As String Implements IViewModelStringsService.NewAddress
		Get
			Return "Neue Adresse"
		End Get
	End Property

	ReadOnly Property ErrorCreatingContact As String Implements IViewModelStringsService.ErrorCreatingContact
		Get
			Return "Fehler beim hinzufügen des Kontaktwegs"
		End Get
	End Property

	ReadOnly Property ErrorCreatingAddress As String Implements IViewModelStringsService.ErrorCreatingAddress
		Get
			Return "Fehler beim hinzufügen der Addresse"
		End Get
	End Property

	ReadOnly Property ErrorSettingAddressAsDefault As String Implements IViewModelStringsService.ErrorSettingAddressAsDefault
		Get
			' "Standard-Adresse" and, in the next message, "Standard-Kontaktweg" render "default"
			' as "Standard" joined with a hyphen. Both messages use "festlegen" for setting the
			' default.
			Return "Fehler beim festlegen der Standard-Adresse"
		End Get
	End Property

	ReadOnly Property ErrorSettingContactAsDefault As String Implements IViewModelStringsService.ErrorSettingContactAsDefault
		Get
			Return "Fehler beim festlegen des Standard-Kontaktwegs"
		End Get
	End Property

	ReadOnly Property ErrorDeletingContact As String Implements IViewModelStringsService.ErrorDeletingContact
		Get
			' Deleting contacts and addresses uses "entfernen" (remove). Most other deletion
			' messages, such as ErrorDeletingPin and ErrorDeletingTask, use "löschen".
			Return "Fehler beim entfernen des Kontaktwegs"
		End Get
	End Property

	ReadOnly Property ErrorDeletingAddress As String Implements IViewModelStringsService.ErrorDeletingAddress
		Get
			Return "Fehler beim entfernen der Addresse"
		End Get
	End Property

	ReadOnly Property NewContact As String Implements IViewModelStringsService.NewContact
		Get
			Return "Neuer Kontaktweg"
		End Get
	End Property

	''' <summary>
	''' The trailing space after the prefix is part of the value. Anything that appends to or
	''' compares with this preset sees it.
	''' </summary>
	ReadOnly Property ContactValuePreset As String Implements IViewModelStringsService.ContactValuePreset
		Get
			Return "+49 "
		End Get
	End Property

	ReadOnly Property ErrorGeneratingCustomerId As String Implements IViewModelStringsService.ErrorGeneratingCustomerId
		Get
			' The Id in the member name appears as "Kundennummer", customer number. "Ermitteln"
			' (determine) is also the verb used by ErrorSearchingCity.
			Return "Fehler beim Ermitteln der Kundennummer"
		End Get
	End Property

	ReadOnly Property ErrorSearchingCity As String Implements IViewModelStringsService.ErrorSearchingCity
		Get
			' "Ort" takes the long genitive "-es", giving "des Ortes". The member name speaks of
			' searching, while the text speaks of determining the place.
			Return "Fehler beim Ermitteln des Ortes"
		End Get
	End Property

	ReadOnly Property NewMarker As String Implements IViewModelStringsService.NewMarker
		Get
			Return "Neue Markierung"
		End Get
	End Property

#Region "Meeting"

	''' <summary>
	''' The title follows the hyphen with no space. Nothing gives "Meetingeinladung-".
	''' </summary>
	ReadOnly Property NewMeetingFeed(meetingTitel As String) As String Implements IViewModelStringsService.NewMeetingFeed
		Get
			' A title such as "Planung" gives "Meetingeinladung-Planung". Nothing is trimmed, so a
			' title that starts with a space gives "Meetingeinladung- Planung".
			Return String.Format("Meetingeinladung-{0}", meetingTitel)
		End Get
	End Property

	''' <summary>
	''' Each of {0}, {2} and {5} is followed by the line break stored in the literal, so every gap
	''' holds two breaks and an empty line appears between greeting, day, time and place. The space
	''' before each placeholder stays at the end of its line. In a custom format the colon of
	''' "HH:mm" is the culture's time separator, so another separator prints instead, while the dots
	''' of "ddd. dd.MM.yyyy" are literal.
	''' </summary>
	ReadOnly Property NewMeetingFeedText(startDate As DateTime, endDate As DateTime, city As String) As String Implements IViewModelStringsService.NewMeetingFeedText
		Get
			' This literal also spans source lines, so the indentation before "Tag:", "Zeit:" and
			' "Ort:" and each source line break become part of the feed text. Placeholders {0},
			' {2} and {5} are the line breaks, {1} the date, {3} and {4} the times and {6} the
			' city; inserting a placeholder means renumbering every later one and its argument.
			' "ddd" gives the abbreviated day name of the current culture, and the dot after it is
			' literal. "HH:mm" is 24-hour, so a start of 09:00 and an end of 10:30 give "Zeit:
			' 09:00-10:30". Only the clock time of endDate is printed, never its date. A Nothing
			' city formats as empty, leaving "Ort:" with nothing after it.
			Return String.Format("Hallo, ich habe ein Meeting für uns erstellt. {0}
                 Tag: {1} {2}
                 Zeit: {3}-{4} {5}
                 Ort: {6}", Environment.NewLine, startDate.ToString("ddd. dd.MM.yyyy"), Environment.NewLine, startDate.ToString("HH:mm"), endDate.ToString("HH:mm"), Environment.NewLine, city)
		End Get
	End Property

	''' <summary>
	''' With the default True the text ends by saying a leader was assigned automatically; with
	''' False it asks the user to assign one. An optional default is compiled into each call site,
	''' and callers going through the interface take the default declared there, so editing it here
	''' alone does not change what those callers pass.
	''' </summary>
	ReadOnly Property ErrorHasNoLeader(Optional autoAssigned As Boolean = True) As String Implements IViewModelStringsService.ErrorHasNoLeader
		Get
			' The first sentence ends in a space so the appended sentence stays separate; dropping
			' that space joins the two sentences.
			Return "Unter den Teilnehmern ist keine Leiter vorhanden, dies ist nicht möglich! " + If(autoAssigned, "Es wurde automatisch ein Leiter festgelegt.", "Bitte weisen sie einen Leiter zu!")
		End Get
	End Property

#End Region

#Region "Model"

	''' <summary>
	''' The empty parentheses declare no parameters, so this property behaves the same as one
	''' declared without them.
	''' </summary>
	ReadOnly Property ErrorLoadingTimeAccountSaldo() As String Implements IViewModelStringsService.ErrorLoadingTimeAccountSaldo
		Get
			Return "Fehler beim Laden des Zeitkontosaldos"
		End Get
	End Property

	ReadOnly Property ErrorSettingState As String Implements IViewModelStringsService.ErrorSettingState
		Get
			Return "Fehler beim Setzen des Status"
		End Get
	End Property

	ReadOnly Property ErrorLoadingStampingModel As String Implements IViewModelStringsService.ErrorLoadingStampingModel
		Get
			Return "Fehler beim Laden des Stempelmodells"
		End Get
	End Property

	ReadOnly Property Year As String Implements IViewModelStringsService.Year
		Get
			' Only the singular exists here. There is no plural counterpart like Days or Months,
			' so a caller cannot choose "Jahre" through this class.
			Return "Jahr"
		End Get
	End Property

	ReadOnly Property ErrorLoadingVersionInfo As String Implements IViewModelStringsService.ErrorLoadingVersionInfo
		Get
			Return "Fehler beim laden der Versions Informationen"
		End Get
	End Property

	ReadOnly Property NewVersion As String Implements IViewModelStringsService.NewVersion
		Get
			' The parentheses are part of the value. A caller that appends it to a name has to
			' supply the space itself; "Plan" gives "Plan (Version)" only if that space is added.
			Return "(Version)"
		End Get
	End Property

	ReadOnly Property ErrorLoadingShift As String Implements IViewModelStringsService.ErrorLoadingShift
		Get
			Return "Fehler beim Laden der Schicht"
		End Get
	End Property

	ReadOnly Property CommandNotSet As String Implements IViewModelStringsService.CommandNotSet
		Get
			' A full sentence ending in a full stop. It gives the cause, that the command could
			' not be resolved, so the text stands without any further detail.
			Return "Kommando kann nicht ausgeführt werden, da es nicht aufgelöst werden konnte."
		End Get
	End Property

	ReadOnly Property ReportPortfolio As String Implements IViewModelStringsService.ReportPortfolio
		Get
			Return "Report-Mappe"
		End Get
	End Property

	ReadOnly Property IsNotSet As String Implements IViewModelStringsService.IsNotSet
		Get
			' IsSet and IsNotSet form a pair: "Gesetzt" and "Nicht gesetzt". Choosing between them
			' from a Boolean is left to the caller, as with the unit pairs.
			Return "Nicht gesetzt"
		End Get
	End Property

	ReadOnly Property IsSet As String Implements IViewModelStringsService.IsSet
		Get
			Return "Gesetzt"
		End Get
	End Property

	''' <summary>
	''' Names are inserted as given, and Nothing becomes empty. A missing previous editor with new
	''' editor "B" gives "Bearbeiter von  zu B gewechselt." with two spaces.
	''' </summary>
	Public ReadOnly Property TaskHistoryEditorChangedText(prevEditorName As String, newEditorName As String) As String Implements IViewModelStringsService.TaskHistoryEditorChangedText
		Get
			Return $"Bearbeiter von {prevEditorName} zu {newEditorName} gewechselt."
		End Get
	End Property

	''' <summary>
	''' For "Offen" and "Erledigt" the text is "Status von Offen zu Erledigt gewechselt.". Nothing
	''' arguments become empty in the same way as for the editor text.
	''' </summary>
	Public ReadOnly Property TaskHistoryStateChangedText(prevStateName As String, newStateName As String) As String Implements IViewModelStringsService.TaskHistoryStateChangedText
		Get
			Return $"Status von {prevStateName} zu {newStateName} gewechselt."
		End Get
	End Property

	''' <summary>
	''' The item name leads, followed by a colon. Item "A" with states "X" and "Y" gives "A: Status
	''' von X zu Y gewechselt.".
	''' </summary>
	Public ReadOnly Property TaskHistorySimpleListStateChangedText(simpleListItemName As String, prevStateName As String, newStateName As String) As String Implements IViewModelStringsService.TaskHistorySimpleListStateChangedText
		Get
			Return $"{simpleListItemName}: Status von {prevStateName} zu {newStateName} gewechselt."
		End Get
	End Property

	''' <summary>
	''' Builds the text on every read and walks names exactly once. A Nothing sequence makes For
	''' Each throw NullReferenceException. An empty sequence yields only the header line.
	''' </summary>
	Public ReadOnly Property FollowingDocumentsCouldNotBeSaved(names As IEnumerable(Of String)) As String Implements IViewModelStringsService.FollowingDocumentsCouldNotBeSaved
		Get
			' Creating a new builder on each read means no text from an earlier call carries over.
			' The header is always the first line, even when names is empty.
			Dim sb = New StringBuilder()
			' AppendLine ends every line with Environment.NewLine, the last name included, so the
			' result always ends in a line break. For "a.pdf" and "b.pdf" the result is the
			' header, then "a.pdf" and "b.pdf" each on its own line, then a trailing break.
			sb.AppendLine("Folgende Dokumente konnten nicht gespeichert werden:")
			' If names is a deferred query, it runs here on every read of the property. Two reads
			' can therefore list different names if the underlying data changed in between.
			For Each name In names
				' A Nothing entry appends only a line break, leaving an empty line in the list.
				sb.AppendLine(name)
			Next
			' No trimming happens, so the trailing line break reaches the caller. A caller that
			' places more text after this value gets that break as the separator.
			Return sb.ToString()
		End Get
	End Property

	ReadOnly Property ErrorDeletingDocument As String Implements IViewModelStringsService.ErrorDeletingDocument
		Get
			Return "Fehler beim löschen des Dokuments"
		End Get
	End Property

	''' <summary>
	''' The break comes only from Environment.NewLine. The literal sits on one source line, so
	''' unlike the multi-line literals it adds no source indentation.
	''' </summary>
	ReadOnly Property SaveUnsavedDataMessage As String Implements IViewModelStringsService.SaveUnsavedDataMessage
		Get
			Return String.Format("Es sind noch ungesicherte Änderungen vorhanden.{0}Sollen diese jetzt gespeichert werden?", Environment.NewLine)
		End Get
	End Property

	ReadOnly Property SaveUnsavedDataTitle As String Implements IViewModelStringsService.SaveUnsavedDataTitle
		Get
			' The title ends in "?" and pairs with SaveUnsavedDataMessage, which asks the same
			' question in full over two lines.
			Return "Änderungen speichern?"
		End Get
	End Property

	ReadOnly Property NewDocument As String Implements IViewModelStringsService.NewDocument
		Get
			' Written as one word with no space, unlike the other New* captions such as "Neue
			' Notiz". Anything that matches or splits this value sees it without the space.
			Return "NeuesDokument"
		End Get
	End Property

	ReadOnly Property ErrorLoadingPlans As String Implements IViewModelStringsService.ErrorLoadingPlans
		Get
			Return "Fehler beim Laden der Planeinsätze"
		End Get
	End Property

	ReadOnly Property AllCategories As String Implements IViewModelStringsService.AllCategories
		Get
			Return "Alle"
		End Get
	End Property

	ReadOnly Property AllGroups As String Implements IViewModelStringsService.AllGroups
		Get
			Return "Alle"
		End Get
	End Property

	ReadOnly Property ErrorLoadingEventMembers As String Implements IViewModelStringsService.ErrorLoadingEventMembers
		Get
			' Same text as ErrorLoadingParticipants. The two are separate properties, so one can
			' be reworded without changing the other.
			Return "Fehler beim Laden der Teilnehmer"
		End Get
	End Property

	''' <summary>
	''' Neuter form, matching "Konto".
	''' </summary>
	ReadOnly Property NoLorvatorAccount As String Implements IViewModelStringsService.NoLorvatorAccount
		Get
			Return "Keins"
		End Get
	End Property

	ReadOnly Property ErrorLoadingLorvatorAccounts As String Implements IViewModelStringsService.ErrorLoadingLorvatorAccounts
		Get
			Return "Fehler beim Laden der Conga-Konten"
		End Get
	End Property

	ReadOnly Property AllCompanies As String Implements IViewModelStringsService.AllCompanies
		Get
			Return "Alle"
		End Get
	End Property

	ReadOnly Property ErrorDeletingBreak As String Implements IViewModelStringsService.ErrorDeletingBreak
		Get
			' Singular, feminine "der Pause", and ErrorDeletingTime below says "der Zeit". Both
			' use "löschen", unlike ErrorDeletingWorktime.
			Return "Fehler beim löschen der Pause"
		End Get
	End Property

	ReadOnly Property ErrorDeletingTime As String Implements IViewModelStringsService.ErrorDeletingTime
		Get
			Return "Fehler beim löschen der Zeit"
		End Get
	End Property

	ReadOnly Property ErrorLoadingMeetingData As String Implements IViewModelStringsService.ErrorLoadingMeetingData
		Get
			Return "Fehler beim laden der Meeting-Daten"
		End Get
	End Property

	ReadOnly Property ErrorDeletingParticipant As String Implements IViewModelStringsService.ErrorDeletingParticipant
		Get
			Return "Fehler beim löschen des Teilnehmer"
		End Get
	End Property

	ReadOnly Property ErrorDeletingAgendaTop As String Implements IViewModelStringsService.ErrorDeletingAgendaTop
		Get
			' "Agenda-Punkt" is masculine, hence "des Agenda-Punkts". ErrorAddingAgendaTop uses
			' the same genitive, so the add and delete messages name the object identically.
			Return "Fehler beim löschen des Agenda-Punkts"
		End Get
	End Property

	ReadOnly Property ErrorDeletingTask As String Implements IViewModelStringsService.ErrorDeletingTask
		Get
			Return "Fehler beim löschen der Aufgabe"
		End Get
	End Property

	ReadOnly Property ErrorAddingAgendaTop As String Implements IViewModelStringsService.ErrorAddingAgendaTop
		Get
			Return "Fehler beim hinzufügen des Agenda-Punkts"
		End Get
	End Property

	ReadOnly Property ErrorDuplicatingMeeting As String Implements IViewModelStringsService.ErrorDuplicatingMeeting
		Get
			' The text says "kopieren" (copy). ErrorDuplicatingTask says "Duplizieren", so the
			' same English verb maps to two German ones.
			Return "Fehler beim kopieren des Meetings"
		End Get
	End Property

	ReadOnly Property ErrorLoadingCustomerData As String Implements IViewModelStringsService.ErrorLoadingCustomerData
		Get
			Return "Fehler beim Laden der Kundendaten"
		End Get
	End Property

	ReadOnly Property Threshold As String Implements IViewModelStringsService.Threshold
		Get
			Return "Schwelle"
		End Get
	End Property

	ReadOnly Property NewView As String Implements IViewModelStringsService.NewView
		Get
			Return "Neue Ansicht"
		End Get
	End Property

	ReadOnly Property ErrorRestoringLayout As String Implements IViewModelStringsService.ErrorRestoringLayout
		Get
			' The wording is the same as a layout load error, "Laden des Layouts". The restoring
			' in the member name does not appear in the text.
			Return "Fehler beim Laden des Layouts"
		End Get
	End Property

	ReadOnly Property ErrorLoadingViews As String Implements IViewModelStringsService.ErrorLoadingViews
		Get
			' Plural "der Ansichten". ErrorLoadingView and ErrorSavingView use the singular "der
			' Ansicht", with the same article because "Ansicht" is feminine.
			Return "Fehler beim Laden der Ansichten"
		End Get
	End Property

	ReadOnly Property ErrorLoadingRights As String Implements IViewModelStringsService.ErrorLoadingRights
		Get
			Return "Fehler beim laden der Rechte"
		End Get
	End Property

	ReadOnly Property NewFeed As String Implements IViewModelStringsService.NewFeed
		Get
			Return "Neuer Feed"
		End Get
	End Property

	ReadOnly Property ErrorLoadingMails As String Implements IViewModelStringsService.ErrorLoadingMails
		Get
			Return "Fehler beim laden der Mails"
		End Get
	End Property

	ReadOnly Property ErrorLoadingConfiguration As String Implements IViewModelStringsService.ErrorLoadingConfiguration
		Get
			Return "Fehler beim laden der Konfiguration"
		End Get
	End Property

	ReadOnly Property InvalidFolderSelected As String Implements IViewModelStringsService.InvalidFolderSelected
		Get
			' A full sentence ending in "!". It judges the chosen folder as invalid rather than
			' reporting a failed operation, so it has no "Fehler beim" opening.
			Return "Der ausgewählte Ordner ist nicht gültig!"
		End Get
	End Property

	ReadOnly Property ErrorLoadingMailServers As String Implements IViewModelStringsService.ErrorLoadingMailServers
		Get
			Return "Fehler beim laden der Mail-Server"
		End Get
	End Property

	ReadOnly Property NewMailServer As String Implements IViewModelStringsService.NewMailServer
		Get
			' "Mail-Server" is hyphenated and masculine, hence "Neuer". ErrorLoadingMailServers
			' and ReportProgressLoadingMailServers keep the same hyphenated spelling.
			Return "Neuer Mail-Server"
		End Get
	End Property

	ReadOnly Property ErrorSendMail As String Implements IViewModelStringsService.ErrorSendMail
		Get
			Return "Fehler beim versenden der Mail"
		End Get
	End Property

#End Region

#Region "Issues"

	''' <summary>
	''' Every ReportProgress* text except ReportProgressLoadingStartpage ends with three dots. Most
	''' start with "Lade"; ReportProgressCreatingFile uses "Erstelle" and
	''' ReportProgressSearchingEmploymentsByPlan uses "Suche".
	''' </summary>
	ReadOnly Property ReportProgressLoadingRights As String Implements IViewModelStringsService.ReportProgressLoadingRights
		Get
			Return "Lade Rechte..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingTasks As String Implements IViewModelStringsService.ReportProgressLoadingTasks
		Get
			Return "Lade Aufgaben..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingMeetings As String Implements IViewModelStringsService.ReportProgressLoadingMeetings
		Get
			Return "Lade Meetings..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingFeeds As String Implements IViewModelStringsService.ReportProgressLoadingFeeds
		Get
			Return "Lade Feeds..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingMyDay As String Implements IViewModelStringsService.ReportProgressLoadingMyDay
		Get
			Return "Lade MyDay..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingStartpage As String Implements IViewModelStringsService.ReportProgressLoadingStartpage
		Get
			Return "Lade Startseite"
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingMetadata As String Implements IViewModelStringsService.ReportProgressLoadingMetadata
		Get
			Return "Lade Metadaten..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingNotes As String Implements IViewModelStringsService.ReportProgressLoadingNotes
		Get
			Return "Lade Notizen..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingDocuments As String Implements IViewModelStringsService.ReportProgressLoadingDocuments
		Get
			Return "Lade Dokumente..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingLists As String Implements IViewModelStringsService.ReportProgressLoadingLists
		Get
			Return "Lade Listen..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingMyData As String Implements IViewModelStringsService.ReportProgressLoadingMyData
		Get
			' "Meine Daten", "Meine Zeiten" and "Meine Urlaubszeiten" capitalise "Meine" in the
			' middle of the text. The loading messages around them write their nouns in the usual
			' way.
			Return "Lade Meine Daten..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingMyTimes As String Implements IViewModelStringsService.ReportProgressLoadingMyTimes
		Get
			Return "Lade Meine Zeiten..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingMyVacations As String Implements IViewModelStringsService.ReportProgressLoadingMyVacations
		Get
			Return "Lade Meine Urlaubszeiten..."
		End Get
	End Property

	ReadOnly Property ErrorSavingReminding As String Implements IViewModelStringsService.ErrorSavingReminding
		Get
			Return "Fehler beim speichern der Erinnerung"
		End Get
	End Property

	ReadOnly Property ErrorLoadingTeam As String Implements IViewModelStringsService.ErrorLoadingTeam
		Get
			' The text uses the plural "der Teams", while the member name is singular. NewTeam's
			' "Neues Team" treats the noun as neuter.
			Return "Fehler beim laden der Teams"
		End Get
	End Property

	ReadOnly Property NewTeam As String Implements IViewModelStringsService.NewTeam
		Get
			Return "Neues Team"
		End Get
	End Property

	''' <summary>
	''' There is no range check or padding. Week 7 gives "KW 7" and week 23 gives "KW 23", and 0 or
	''' negative numbers are printed as they are.
	''' </summary>
	Function GetCalendarWeek(week As Integer) As String Implements IViewModelStringsService.GetCalendarWeek
		Return $"KW {week}"
	End Function

	ReadOnly Property NewFolder As String Implements IViewModelStringsService.NewFolder
		Get
			Return "Neuer Ordner"
		End Get
	End Property

	ReadOnly Property ErrorLoadingVisibilities As String Implements IViewModelStringsService.ErrorLoadingVisibilities
		Get
			Return "Fehler beim laden der Sichtbarkeiten"
		End Get
	End Property

	ReadOnly Property ErrorCallingPhone As String Implements IViewModelStringsService.ErrorCallingPhone
		Get
			Return "Fehler beim Durchführen des Anrufs"
		End Get
	End Property

#End Region

#Region "Startpage"

	ReadOnly Property ReportProgressLoadingMyDayTasks As String Implements IViewModelStringsService.ReportProgressLoadingMyDayTasks
		Get
			' The MyDay sub-steps are hyphenated compounds, "MyDay-Aufgaben" and "MyDay-Termine".
			' ReportProgressLoadingMyDay uses the bare "MyDay".
			Return "Lade MyDay-Aufgaben..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingMyDayAppointments As String Implements IViewModelStringsService.ReportProgressLoadingMyDayAppointments
		Get
			Return "Lade MyDay-Termine..."
		End Get
	End Property

#End Region

#Region "Orglink"

	ReadOnly Property PhysicalConnection As String Implements IViewModelStringsService.PhysicalConnection
		Get
			' The text names DNS name resolution, not a physical link. The three texts in this
			' region name, in order, name resolution, database access and a server that was not
			' found.
			Return "DNS Auflösung"
		End Get
	End Property

	ReadOnly Property DbAccess As String Implements IViewModelStringsService.DbAccess
		Get
			Return "Datenbankzugriff"
		End Get
	End Property

	ReadOnly Property ServerNotFound As String Implements IViewModelStringsService.ServerNotFound
		Get
			Return "Server nicht gefunden"
		End Get
	End Property

#End Region

	ReadOnly Property Timespan As String Implements IViewModelStringsService.Timespan
		Get
			' "Zeitraum" here and "Zeitspanne" in ErrorSettingTimescale are different German
			' words. Changing one does not change the other.
			Return "Zeitraum"
		End Get
	End Property

	ReadOnly Property ErrorLoadingSummary As String Implements IViewModelStringsService.ErrorLoadingSummary
		Get
			Return "Fehler beim laden der Summen"
		End Get
	End Property

	ReadOnly Property ErrorDownloadingFile As String Implements IViewModelStringsService.ErrorDownloadingFile
		Get
			Return "Fehler beim Herunterladen der Datei"
		End Get
	End Property

	ReadOnly Property NewState As String Implements IViewModelStringsService.NewState
		Get
			' "Status" and "Typ" are masculine and take "Neuer", matching the "Keiner" of
			' NoStateLongName and NoTypeLongName. "Gruppe" and "Kategorie" below are feminine and
			' take "Neue", matching "Keine".
			Return "Neuer Status"
		End Get
	End Property

	ReadOnly Property NewType As String Implements IViewModelStringsService.NewType
		Get
			Return "Neuer Typ"
		End Get
	End Property

	ReadOnly Property NewGroup As String Implements IViewModelStringsService.NewGroup
		Get
			Return "Neue Gruppe"
		End Get
	End Property

	ReadOnly Property NewCategory As String Implements IViewModelStringsService.NewCategory
		Get
			Return "Neue Kategorie"
		End Get
	End Property

	ReadOnly Property ErrorRunningSetup As String Implements IViewModelStringsService.ErrorRunningSetup
		Get
			Return "Fehler beim Ausführen des Setups"
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingBookings As String Implements IViewModelStringsService.ReportProgressLoadingBookings
		Get
			Return "Lade Buchungen..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingMeetingAlternatives As String Implements IViewModelStringsService.ReportProgressLoadingMeetingAlternatives
		Get
			Return "Lade Meeting-Alternativen..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingMeetingAlternativeVotings As String Implements IViewModelStringsService.ReportProgressLoadingMeetingAlternativeVotings
		Get
			Return "Lade Meeting-Alternativen Votings..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingMeetingData As String Implements IViewModelStringsService.ReportProgressLoadingMeetingData
		Get
			Return "Lade Meeting-Daten..."
		End Get
	End Property

	ReadOnly Property ErrorLoadingEnvironment As String Implements IViewModelStringsService.ErrorLoadingEnvironment
		Get
			Return "Fehler beim laden der Umgebung"
		End Get
	End Property

	ReadOnly Property ErrorSavingEnvironment As String Implements IViewModelStringsService.ErrorSavingEnvironment
		Get
			' The environment messages share one noun, "der Umgebung", across loading, saving and
			' creating, and differ only in the verb.
			Return "Fehler beim speichern der Umgebung"
		End Get
	End Property

	ReadOnly Property ErrorCreatingEnvironment As String Implements IViewModelStringsService.ErrorCreatingEnvironment
		Get
			Return "Fehler beim erstellen der Umgebung"
		End Get
	End Property

	ReadOnly Property ErrorLoggingIn As String Implements IViewModelStringsService.ErrorLoggingIn
		Get
			Return "Feher beim einloggen"
		End Get
	End Property

	ReadOnly Property ErrorLoadingTickets As String Implements IViewModelStringsService.ErrorLoadingTickets
		Get
			Return "Fehler beim laden der Tickets"
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingTickets As String Implements IViewModelStringsService.ReportProgressLoadingTickets
		Get
			Return "Lade Tickets..."
		End Get
	End Property

	ReadOnly Property ErrorLoadingAccessToken As String Implements IViewModelStringsService.ErrorLoadingAccessToken
		Get
			' The text speaks of creating, "Erstellen", the access token, not loading it.
			' CustomerInformationNotFound calls the same object "Zugangstoken" and
			' NoAccessTokenCreated calls it "Zugriffstoken".
			Return "Fehler beim Erstellen des Zugriffstokens"
		End Get
	End Property

	ReadOnly Property CustomerInformationNotFound As String Implements IViewModelStringsService.CustomerInformationNotFound
		Get
			Return "Für die eingetragenen Kundeninformationen konnte kein Zugangstoken erstellt werden."
		End Get
	End Property

	ReadOnly Property NoAccessTokenCreated As String Implements IViewModelStringsService.NoAccessTokenCreated
		Get
			Return "Es wurde noch kein Zugriffstoken erstellt."
		End Get
	End Property

	ReadOnly Property ErrorCreatingSerialnumbersFile As String Implements IViewModelStringsService.ErrorCreatingSerialnumbersFile
		Get
			' Ends with a full stop, unlike most short Error* texts. "Seriennummern-Datei" is
			' hyphenated like the other compounds here.
			Return "Fehler beim Erstellen der Seriennummern-Datei."
		End Get
	End Property

	ReadOnly Property ErrorLoadingTaskActions As String Implements IViewModelStringsService.ErrorLoadingTaskActions
		Get
			Return "Fehler beim laden der Task-Actions"
		End Get
	End Property

	ReadOnly Property NewAction As String Implements IViewModelStringsService.NewAction
		Get
			' "Action" is used as a feminine loanword, hence "Neue". The task-action messages
			' spell it with a hyphen, "Task-Actions".
			Return "Neue Action"
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingTaskActions As String Implements IViewModelStringsService.ReportProgressLoadingTaskActions
		Get
			Return "Lade Task-Actions..."
		End Get
	End Property

	ReadOnly Property ErrorDuplicatingTask As String Implements IViewModelStringsService.ErrorDuplicatingTask
		Get
			Return "Fehler beim Duplizieren der Aufgabe"
		End Get
	End Property

	''' <summary>
	''' Only NotificationLinkTyp.Task gets the task-specific question. Every other member, and any
	''' integer value not defined in the enum, falls to Case Else and gets the generic wording. A
	''' new enum member needs its own Case to get its own text.
	''' </summary>
	ReadOnly Property NotificationCheckItemText(notificationTyp As NotificationLinkTyp) As String Implements IViewModelStringsService.NotificationCheckItemText
		Get
			Select Case notificationTyp
				Case NotificationLinkTyp.Task
					Return "Soll die Aufgabe auf erledigt gesetzt werden?"
				Case Else
					Return "Soll das Objekt als erledigt markiert werden?"
			End Select
		End Get
	End Property

	ReadOnly Property ErrorCreatingDownloadsFolder As String Implements IViewModelStringsService.ErrorCreatingDownloadsFolder
		Get
			' The interpolated Environment.NewLine puts the fallback notice on its own line.
			Return $"Fehler beim Anlegen des Download-Ordners.{Environment.NewLine}Es wird der Downloads-Ordner des Benutzerkontos für diesen Vorgang verwendet."
		End Get
	End Property

	ReadOnly Property RemoveEmploymentTitle As String Implements IViewModelStringsService.RemoveEmploymentTitle
		Get
			' Title and question come as a pair, like SaveUnsavedDataTitle and
			' SaveUnsavedDataMessage. Both texts speak of an employment assignment,
			' "Beschäftigung", rather than an employee.
			Return "Beschäftigungszuweisung entfernen?"
		End Get
	End Property

	ReadOnly Property RemoveEmploymentText As String Implements IViewModelStringsService.RemoveEmploymentText
		Get
			Return "Soll die zugewiesene Beschäftigung entfernt werden?"
		End Get
	End Property

	ReadOnly Property DayInfos As String Implements IViewModelStringsService.DayInfos
		Get
			Return "Tagesinfos"
		End Get
	End Property

	ReadOnly Property Value As String Implements IViewModelStringsService.Value
		Get
			Return "Wert"
		End Get
	End Property

	ReadOnly Property Note As String Implements IViewModelStringsService.Note
		Get
			Return "Notiz"
		End Get
	End Property

	ReadOnly Property Employment As String Implements IViewModelStringsService.Employment
		Get
			' The same noun, "Mitarbeiter", also appears in NoEmploymentLongName and
			' SelectEmployment. A change of term for employees needs all three, while
			' RemoveEmploymentTitle and RemoveEmploymentText use "Beschäftigung" instead.
			Return "Mitarbeiter"
		End Get
	End Property

	ReadOnly Property ErrorLoadingFileData As String Implements IViewModelStringsService.ErrorLoadingFileData
		Get
			Return "Fehler beim Einlesen der Datei"
		End Get
	End Property

	ReadOnly Property ErrorCreatingReport As String Implements IViewModelStringsService.ErrorCreatingReport
		Get
			Return "Fehler beim Erstellen des Reports"
		End Get
	End Property

	ReadOnly Property ErrorLoadingView As String Implements IViewModelStringsService.ErrorLoadingView
		Get
			Return "Fehler beim Laden der Ansicht"
		End Get
	End Property

	ReadOnly Property ErrorSavingView As String Implements IViewModelStringsService.ErrorSavingView
		Get
			Return "Fehler beim Speichern der Ansicht"
		End Get
	End Property

	ReadOnly Property ErrorDeletingWorktime As String Implements IViewModelStringsService.ErrorDeletingWorktime
		Get
			' The text uses "Stornieren", to cancel or void a work time, where ErrorDeletingTime
			' and ErrorDeletingBreak use "löschen". The member name still speaks of deleting.
			Return "Fehler beim Stornieren der Arbeitszeit"
		End Get
	End Property

	ReadOnly Property NewDiagram As String Implements IViewModelStringsService.NewDiagram
		Get
			Return "Neues Diagram"
		End Get
	End Property

	ReadOnly Property NewComponent As String Implements IViewModelStringsService.NewComponent
		Get
			' "Komponente" is feminine, hence "Neue". NewDiagram beside it uses the neuter
			' "Neues".
			Return "Neue Komponente"
		End Get
	End Property

	''' <summary>
	''' Only Nothing suppresses the suffix. An empty string still takes the suffix branch and gives
	''' "Fehler beim laden der Dokument-Datei: " with a trailing colon and space. "x.docx" gives
	''' "Fehler beim laden der Dokument-Datei: x.docx".
	''' </summary>
	ReadOnly Property ErrorLoadingDocumentFile(Optional fileName As String = Nothing) As String Implements IViewModelStringsService.ErrorLoadingDocumentFile
		Get
			Dim error_ = "Fehler beim laden der Dokument-Datei"
			' Only Nothing is tested, so String.Empty and whitespace-only names also take this
			' branch. A name of a single space gives the base text, a colon and two spaces.
			If fileName IsNot Nothing Then error_ = $"{error_}: {fileName}"
			' When fileName is Nothing, which is the default, error_ still holds the bare base
			' text with no colon.
			Return error_
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingFolders As String Implements IViewModelStringsService.ReportProgressLoadingFolders
		Get
			Return "Lade Ordner..."
		End Get
	End Property

	ReadOnly Property ReportProgressCreatingFile As String Implements IViewModelStringsService.ReportProgressCreatingFile
		Get
			Return "Erstelle Datei..."
		End Get
	End Property

	ReadOnly Property ErrorLoadingTags As String Implements IViewModelStringsService.ErrorLoadingTags
		Get
			Return "Fehler beim laden der Tags"
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingTags As String Implements IViewModelStringsService.ReportProgressLoadingTags
		Get
			Return "Lade Tags..."
		End Get
	End Property

	ReadOnly Property ErrorSearchingEmploymentsByPlan As String Implements IViewModelStringsService.ErrorSearchingEmploymentsByPlan
		Get
			Return "Fehler beim suchen der Mitarbeiter"
		End Get
	End Property

	ReadOnly Property ReportProgressSearchingEmploymentsByPlan As String Implements IViewModelStringsService.ReportProgressSearchingEmploymentsByPlan
		Get
			' The progress text names the plan. ErrorSearchingEmploymentsByPlan only says
			' employees could not be searched, so the plan part of the member name appears in just
			' one of the pair.
			Return "Suche passende Mitarbeiter für den Plan..."
		End Get
	End Property

	ReadOnly Property ErrorLoadingUseRequests As String Implements IViewModelStringsService.ErrorLoadingUseRequests
		Get
			Return "Fehler beim laden der Einsatzanfragen"
		End Get
	End Property

	ReadOnly Property ErrorSetEmploymentUseRequestVote As String Implements IViewModelStringsService.ErrorSetEmploymentUseRequestVote
		Get
			' "Einsatzanfrage" (use request) is joined to the loanword "Vote" with a hyphen.
			' ErrorLoadingUseRequests uses the plural "Einsatzanfragen".
			Return "Fehler beim setzen des Einsatzanfrage-Vote"
		End Get
	End Property

	ReadOnly Property ErrorLoadingPosts As String Implements IViewModelStringsService.ErrorLoadingPosts
		Get
			Return "Fehler beim laden der Posts"
		End Get
	End Property

	ReadOnly Property ErrorStampingWorktime As String Implements IViewModelStringsService.ErrorStampingWorktime
		Get
			Return "Fehler beim Einstempeln der neuen Zeit"
		End Get
	End Property

	ReadOnly Property ErrorCheckingIfMainGroupIsDeletable As String Implements IViewModelStringsService.ErrorCheckingIfMainGroupIsDeletable
		Get
			Return "Fehler beim Prüfen der Löschbarkeit der Hauptgruppe"
		End Get
	End Property

	ReadOnly Property ErrorDeterminingInstallationStates As String Implements IViewModelStringsService.ErrorDeterminingInstallationStates
		Get
			Return "Fehler beim Prüfen des Installationsstatus"
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingMails As String Implements IViewModelStringsService.ReportProgressLoadingMails
		Get
			Return "Lade Mails..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingMailServers As String Implements IViewModelStringsService.ReportProgressLoadingMailServers
		Get
			Return "Lade Mail-Server..."
		End Get
	End Property

	ReadOnly Property ErrorReceivingNewMails As String Implements IViewModelStringsService.ErrorReceivingNewMails
		Get
			Return "Fehler beim empfangen der Mails"
		End Get
	End Property

	ReadOnly Property ErrorLoadingOutlookFolders As String Implements IViewModelStringsService.ErrorLoadingOutlookFolders
		Get
			Return "Fehler beim laden der Outlook-Profile"
		End Get
	End Property

	ReadOnly Property NewRoadmap As String Implements IViewModelStringsService.NewRoadmap
		Get
			' "Roadmap" is feminine ("Neue"), while NewGoal treats "Goal" as neuter ("Neues"). The
			' goal messages agree with that, using "des Goals".
			Return "Neue Roadmap"
		End Get
	End Property

	ReadOnly Property NewGoal As String Implements IViewModelStringsService.NewGoal
		Get
			Return "Neues Goal"
		End Get
	End Property

	ReadOnly Property ErrorCreatingRoadmap As String Implements IViewModelStringsService.ErrorCreatingRoadmap
		Get
			Return "Fehler beim erstellen der Roadmap"
		End Get
	End Property

	ReadOnly Property ErrorLoadingRoadmaps As String Implements IViewModelStringsService.ErrorLoadingRoadmaps
		Get
			Return "Fehler beim laden der Roadmaps"
		End Get
	End Property

	ReadOnly Property ErrorCreatingGoal As String Implements IViewModelStringsService.ErrorCreatingGoal
		Get
			Return "Fehler beim erstellen des Goals"
		End Get
	End Property

	ReadOnly Property ErrorLoadingGoals As String Implements IViewModelStringsService.ErrorLoadingGoals
		Get
			Return "Fehler beim laden der Goals"
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingRoadmaps As String Implements IViewModelStringsService.ReportProgressLoadingRoadmaps
		Get
			Return "Lade Roadmaps..."
		End Get
	End Property

	ReadOnly Property ReportProgressLoadingGoals As String Implements IViewModelStringsService.ReportProgressLoadingGoals
		Get
			Return "Lade Goals..."
		End Get
	End Property

	ReadOnly Property ErrorCreatingUserStory As String Implements IViewModelStringsService.ErrorCreatingUserStory
		Get
			' The user-story messages render the object as "Aufgabenmappe", task folder. The
			' English term from the member names appears in none of these texts.
			Return "Fehler beim erstellen der Aufgabenmappe"
		End Get
	End Property

	ReadOnly Property ErrorLoadingUserStory As String Implements IViewModelStringsService.ErrorLoadingUserStory
		Get
			Return "Fehler beim laden der Aufgabenmappe"
		End Get
	End Property

	ReadOnly Property NewUserStory As String Implements IViewModelStringsService.NewUserStory
		Get
			Return "Neue Aufgabenmappe"
		End Get
	End Property

	ReadOnly Property NewChapter As String Implements IViewModelStringsService.NewChapter
		Get
			Return "Neues Chapter"
		End Get
	End Property

	ReadOnly Property ErrorCreatingChapter As String Implements IViewModelStringsService.ErrorCreatingChapter
		Get
			Return "Fehler beim erstellen des Chapter"
		End Get
	End Property

	ReadOnly Property ErrorLoadingChapter As String Implements IViewModelStringsService.ErrorLoadingChapter
		Get
			Return "Fehler beim laden der Chapter"
		End Get
	End Property

	''' <summary>
	''' batchName goes inside the parentheses unchanged. Nothing gives "Abrechnungswert hat sich auf
	''' 0 geändert ()".
	''' </summary>
	ReadOnly Property BookingHasBeenNullified(batchName As String) As String Implements IViewModelStringsService.BookingHasBeenNullified
		Get
			Return $"Abrechnungswert hat sich auf 0 geändert ({batchName})"
		End Get
	End Property

	ReadOnly Property ErrorLoadingPeriodEndClosings As String Implements IViewModelStringsService.ErrorLoadingPeriodEndClosings
		Get
			Return "Fehler beim laden der Periodenabschlüsse"
		End Get
	End Property

	ReadOnly Property ErrorLoadingScoreTypes As String Implements IViewModelStringsService.ErrorLoadingScoreTypes
		Get
			Return "Fehler beim laden der Score Typen"
		End Get
	End Property

	ReadOnly Property ErrorLoadingScoreCards As String Implements IViewModelStringsService.ErrorLoadingScoreCards
		Get
			Return "Fehler beim laden der Score Cards"
		End Get
	End Property

	ReadOnly Property NewScoreType As String Implements IViewModelStringsService.NewScoreType
		Get
			' NewScoreType and NewScoreCard use hyphens, "Score-Typ" and "Score-Card". The loading
			' messages above write the same nouns with a space, "Score Typen" and "Score Cards".
			Return "Neuer Score-Typ"
		End Get
	End Property

	ReadOnly Property NewScoreCard As String Implements IViewModelStringsService.NewScoreCard
		Get
			Return "Neue Score-Card"
		End Get
	End Property

	ReadOnly Property ErrorReadingServiceBrokerState As String Implements IViewModelStringsService.ErrorReadingServiceBrokerState
		Get
			' In a Visual Basic string literal only a double quote needs escaping, so the
			' apostrophe in "Broker's" is an ordinary character and does not start a comment. The
			' message is a full sentence ending in "!".
			Return "Der Status des Service Broker's konnte nicht festgestellt werden!"
		End Get
	End Property
End Class
End Namespace
