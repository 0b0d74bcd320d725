' Holds one record as plain backing fields behind get/set properties: integer codes, a name and
' short code, the strings Adresse, SubFolder, Anmeldename and Passwort, an optional validity range
' and a type reference. TypUID and the Overridable Typen property are stored side by side but
' separately. No member transforms, checks or derives a value.
Imports System.ComponentModel.DataAnnotations 
Partial Public Class Konnektoren
	
	Private _KonnektorUID As System.Guid
	Public Property KonnektorUID() As System.Guid
		Set(value As System.Guid)
			Me._KonnektorUID = value
		End Set
		Get
			Return Me._KonnektorUID
		End Get
	End Property
	
	''' <summary>
	''' Nothing means no type is referenced. TypUID and Typen are not kept in step, so setting
	''' TypUID alone leaves Typen unchanged.
	''' </summary>
	Private _TypUID As System.Nullable(Of System.Guid)
	Public Property TypUID() As System.Nullable(Of System.Guid)
		Set(value As System.Nullable(Of System.Guid))
			Me._TypUID = value
		End Set
		Get
			Return Me._TypUID
		End Get
	End Property
	
	Private _Art As Integer
	Public Property Art() As Integer
		Set(value As Integer)
			Me._Art = value
		End Set
		Get
			Return Me._Art
		End Get
	End Property
	
	Private _Anbieter As Integer
	Public Property Anbieter() As Integer
		Set(value As Integer)
			Me._Anbieter = value
		End Set
		Get
			Return Me._Anbieter
		End Get
	End Property
	
	Private _Farbe As Integer
	Public Property Farbe() As Integer
		Set(value As Integer)
			Me._Farbe = value
		End Set
		Get
			Return Me._Farbe
		End Get
	End Property
	
	''' <summary>
	''' SortId is only stored, and uniqueness is not enforced, so two records may both hold 3.
	''' </summary>
	Private _SortId As Integer
	Public Property SortId() As Integer
		Set(value As Integer)
			Me._SortId = value
		End Set
		Get
			Return Me._SortId
		End Get
	End Property
	
	Private _GültigAb As System.Nullable(Of Date)
	Public Property GültigAb() As System.Nullable(Of Date)
		Set(value As System.Nullable(Of Date))
			Me._GültigAb = value
		End Set
		Get
			Return Me._GültigAb
		End Get
	End Property
	
	Private _GültigBis As System.Nullable(Of Date)
	Public Property GültigBis() As System.Nullable(Of Date)
		Set(value As System.Nullable(Of Date))
			Me._GültigBis = value
		End Set
		Get
			Return Me._GültigBis
		End Get
	End Property
	
	Private _Bezeichnung As String
	Public Property Bezeichnung() As String
		Set(value As String)
			Me._Bezeichnung = value
		End Set
		Get
			Return Me._Bezeichnung
		End Get
	End Property
	
	Private _Kürzel As String
	Public Property Kürzel() As String
		Set(value As String)
			Me._Kürzel = value
		End Set
		Get
			Return Me._Kürzel
		End Get
	End Property
	
	''' <summary>
	''' Adresse and SubFolder are stored verbatim. Neither is trimmed or combined with the other
	''' here.
	''' </summary>
	Private _Adresse As String
	Public Property Adresse() As String
		Set(value As String)
			Me._Adresse = value
		End Set
		Get
			Return Me._Adresse
		End Get
	End Property
	
	Private _SubFolder As String
	Public Property SubFolder() As String
		Set(value As String)
			Me._SubFolder = value
		End Set
		Get
			Return Me._SubFolder
		End Get
	End Property
	
	Private _Anmeldename As String
	Public Property Anmeldename() As String
		Set(value As String)
			Me._Anmeldename = value
		End Set
		Get
			Return Me._Anmeldename
		End Get
	End Property
	
	''' <summary>
	''' The setter keeps the assigned string unchanged, and this class applies no transformation to
	''' it.
	''' </summary>
	Private _Passwort As String
	Public Property Passwort() As String
		Set(value As String)
			Me._Passwort = value
		End Set
		Get
			Return Me._Passwort
		End Get
	End Property
	
	Private _Typen As Typen
	Public Overridable Property Typen() As Typen
		Set(value As Typen)
			Me._Typen = value
		End Set
		Get
			Return Me._Typen
		End Get
	End Property
End Class
