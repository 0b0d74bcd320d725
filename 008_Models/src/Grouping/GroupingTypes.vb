Imports HumanResourcesEnums

#Region "Information Keeper"

Namespace Grouping

	''' <summary>
	''' Gruppierungstypen für datumsbezogene Gruppen
	''' </summary>
	Public Enum DateGroupingTypes
		''' <summary>
		''' Neuere
		''' </summary>
		Newer
		''' <summary>
		''' Nächster Monat
		''' </summary>
		NextMonth
		''' <summary>
		''' Nächsten Monate
		''' </summary>
		NextCurrentMonth
		''' <summary>
		''' Übernächste Woche
		''' </summary>
		WeekAfterNext
		''' <summary>
		''' Nächste Woche
		''' </summary>
		NextWeek
		''' <summary>
		''' Nächste Wochen
		''' </summary>
		NextCurrentWeek
		''' <summary>
		''' Übermorgen
		''' </summary>
		DayAfterTomorrow
		''' <summary>
		''' Morgen
		''' </summary>
		Tomorrow
		''' <summary>
		''' Heute
		''' </summary>
		Today
		''' <summary>
		''' Gestern
		''' </summary>
		Yesterday
		''' <summary>
		''' Vorgestern
		''' </summary>
		DayBeforeYesterday
		''' <summary>
		''' Letzte Wochen
		''' </summary>
		LastCurrentWeek
		''' <summary>
		''' Letzte Woche
		''' </summary>
		LastWeek
		''' <summary>
		''' Vorletzte Woche
		''' </summary>
		PenultimateWeek
		''' <summary>
		''' Letzte Monate
		''' </summary>
		LastCurrentMonth
		''' <summary>
		''' Letzter Monat
		''' </summary>
		LastMonth
		''' <summary>
		''' Ältere
		''' </summary>
		Older
	End Enum

End Namespace

#End Region

#Region "Groupable Model"

Namespace Grouping
	''' <summary>
	''' Gruppierungsinformation
	''' </summary>
	Public Interface IGroupable
		''' <summary>
		''' Eigener Identifier
		''' </summary>
		Property Groupable_Id() As Guid?

		''' <summary>
		''' Gruppierung als gruppierbare Eigenschaft.
		''' Ist die Gruppierung gleich der Identität, wird diese nicht berücksichtigt
		''' </summary>
		''' <returns>Gruppierung</returns>
		Property Groupable_ParentId() As Guid?

		''' <summary>
		''' Name der Gruppe
		''' </summary>
		Property Groupable_Name() As String

		''' <summary>
		''' Sortiernummer der Gruppe
		''' </summary>
		Property Groupable_Sort() As Integer

		''' <summary>
		''' Farbe der Gruppe
		''' </summary>
		Property Groupable_Color() As Integer

		''' <summary>
		''' Symbol der Gruppe
		''' </summary>
		Property Groupable_Icon() As Byte()

		''' <summary>
		''' Gruppierungsart
		''' </summary>
		''' <returns>Gruppierungsart</returns>
		Property Groupable_Type() As DateGroupingTypes

	End Interface
End Namespace

#End Region

#Region "Group Modeled"

Namespace Grouping
	''' <summary>
	''' Gruppierungsinformation der Kategorie
	''' </summary>
	Public Interface ICategoryGroupable : Inherits IGroupable
		''' <summary>
		''' Kategorie des Terminkalendereintrag
		''' </summary>
		''' <returns>Kategorie</returns>
		ReadOnly Property Groupable_CategoryId() As Guid?
		''' <summary>
		''' Beschreiber des Terminkalender
		''' </summary>
		ReadOnly Property Groupable_CategoryName() As String
		''' <summary>
		''' Sortiernummer der Kategorie
		''' </summary>
		ReadOnly Property Groupable_CategorySortId() As Integer
		''' <summary>
		''' Id der Kategoriefarbe.
		''' </summary>
		ReadOnly Property Groupable_CategoryColor() As Integer
	End Interface

	''' <summary>
	''' Gruppierungsinformation der Gruppe
	''' </summary>
	Public Interface IGroupGroupable : Inherits IGroupable
		''' <summary>
		''' Typ der Veranstaltung
		''' </summary>
		''' <returns>Typ</returns>
		ReadOnly Property Groupable_GroupId() As Guid?
		''' <summary>
		''' Typenname
		''' </summary>
		''' <returns>Typename</returns>
		ReadOnly Property Groupable_GroupName() As String
		''' <summary>
		''' Sortiernummer
		''' </summary>
		''' <returns>Sortierung</returns>
		ReadOnly Property Groupable_GroupSortId() As Integer

		''' <summary>
		''' Id der Kategoriefarbe.
		''' </summary>
		ReadOnly Property Groupable_GroupColor() As Integer


	End Interface

	''' <summary>
	''' Gruppierungsinformation des Terminartes
	''' </summary>
	Public Interface ITypeGroupable : Inherits IGroupable
		''' <summary>
		''' Typ der Veranstaltung
		''' </summary>
		''' <returns>Typ</returns>
		ReadOnly Property Groupable_TypeId() As Guid?
		''' <summary>
		''' Typenname
		''' </summary>
		''' <returns>Typename</returns>
		ReadOnly Property Groupable_TypeName() As String
		''' <summary>
		''' Sortiernummer
		''' </summary>
		''' <returns>Sortierung</returns>
		ReadOnly Property Groupable_TypeSort() As Integer
		''' <summary>
		''' Id der Kategoriefarbe.
		''' </summary>
		ReadOnly Property Groupable_TypeColor() As Integer

		''' <summary>
		''' Relatives Icon oder Thumbnail; keine volle Auflösung
		''' </summary>
		ReadOnly Property Groupable_TypeIcon() As Byte()
	End Interface

	''' <summary>
	''' Gruppierungsinformation des Datums
	''' </summary>
	Public Interface IDateGroupable : Inherits IGroupable
		''' <summary>
		''' Datumswert
		''' </summary>
		''' <returns>Datumswert</returns>
		ReadOnly Property Groupable_Date() As Date
	End Interface

	''' <summary>
	''' Taskcontext information for grouping.
	''' </summary>
	Public Interface ITaskContextGroupable : Inherits IGroupable
		''' <summary>
		''' Id of the context.
		''' </summary>
		ReadOnly Property Groupable_TaskContextId() As Guid?

		''' <summary>
		''' Id of the parent context.
		''' </summary>
		ReadOnly Property Groupable_TaskContextParentId() As Guid?

		''' <summary>
		''' Name of the context.
		''' </summary>
		ReadOnly Property Groupable_TaskContextName() As String

		''' <summary>
		''' Sort of the context.
		''' </summary>
		ReadOnly Property Groupable_TaskContextSort() As Integer

		''' <summary>
		''' Color of the context.
		''' </summary>
		ReadOnly Property Groupable_TaskContextColor() As Integer
	End Interface

	''' <summary>
	''' Taskfolder information for grouping.
	''' </summary>
	Public Interface ITaskFolderGroupable : Inherits IGroupable
		''' <summary>
		''' Id of the folder.
		''' </summary>
		ReadOnly Property Groupable_TaskFolderId() As Guid?

		''' <summary>
		''' Name of the folder.
		''' </summary>
		ReadOnly Property Groupable_TaskFolderName() As String

		''' <summary>
		''' Sort of the folder.
		''' </summary>
		ReadOnly Property Groupable_TaskFolderSort() As Integer

		''' <summary>
		''' Id of the folder that is never Nothing; Guid.Empty where the plain id is to be taken.
		''' </summary>
		ReadOnly Property Groupable_TaskFolderNotNullId() As Guid

		''' <summary>
		''' Color of the folder.
		''' </summary>
		ReadOnly Property Groupable_TaskFolderColor() As Integer

		''' <summary>
		''' Icon of the folder.
		''' </summary>
		ReadOnly Property Groupable_TaskFolderIcon() As Byte()

	End Interface


	''' <summary>
	''' State information for grouping.
	''' </summary>
	Public Interface IStateGroupable : Inherits IGroupable
		''' <summary>
		''' Id of the state.
		''' </summary>
		ReadOnly Property Groupable_StateId() As Guid?

		''' <summary>
		''' Name of the state.
		''' </summary>
		ReadOnly Property Groupable_StateName() As String

		''' <summary>
		''' Sort of the state.
		''' </summary>
		ReadOnly Property Groupable_StateSort() As Integer

		''' <summary>
		''' Color of the state.
		''' </summary>
		ReadOnly Property Groupable_StateColor() As Integer

		''' <summary>
		''' Icon of the state.
		''' </summary>
		ReadOnly Property Groupable_StateIcon() As Byte()
	End Interface

	''' <summary>
	''' Grouping information for customer projects, in the pattern of the other IGroupable
	''' interfaces here. It adds a read-only id, name and sort number on top of the settable
	''' Groupable_Id and Groupable_ParentId from IGroupable. Unlike ICategoryGroupable,
	''' IGroupGroupable and ITypeGroupable it has no color. Unlike ITaskContextGroupable it has no
	''' parent id of its own, so a parent relation only comes through Groupable_ParentId.
	''' Groupable_CustomerProjectId is nullable, so an item may have no project. By the IGroupable
	''' doc, a parent id equal to the item's own id is not used as a grouping. The sort number is a
	''' plain Integer with no range given.
	''' </summary>
	Public Interface ICustomerProjectGroupable : Inherits IGroupable
		''' <summary>
		''' Id of the customer project
		''' </summary>
		ReadOnly Property Groupable_CustomerProjectId() As Guid?

		''' <summary>
		''' Name of the customer project.
		''' </summary>
		ReadOnly Property Groupable_CustomerProjectName() As String

		''' <summary>
		''' Sort of the customer project.
		''' </summary>
		ReadOnly Property Groupable_CustomerProjectSort() As Integer

	End Interface


End Namespace

#End Region
