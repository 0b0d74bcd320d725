' Holds one record that links three Guid keys with free-text fields and an optional date range,
' each stored as a plain backing field behind a get/set property. No property checks or derives
' anything, so each value reads back exactly as it was last assigned.
Imports System.ComponentModel.DataAnnotations 
Partial Public Class Kompetenzpaten
	
	Private _PateUID As System.Guid
	Public Property PateUID() As System.Guid
		Set(value As System.Guid)
			Me._PateUID = value
		End Set
		Get
			Return Me._PateUID
		End Get
	End Property
	
	Private _KompetenzUID As System.Guid
	Public Property KompetenzUID() As System.Guid
		Set(value As System.Guid)
			Me._KompetenzUID = value
		End Set
		Get
			Return Me._KompetenzUID
		End Get
	End Property
	
	Private _BeschäftigungUID As System.Guid
	Public Property BeschäftigungUID() As System.Guid
		Set(value As System.Guid)
			Me._BeschäftigungUID = value
		End Set
		Get
			Return Me._BeschäftigungUID
		End Get
	End Property
	
	Private _Funktion As String
	Public Property Funktion() As String
		Set(value As String)
			Me._Funktion = value
		End Set
		Get
			Return Me._Funktion
		End Get
	End Property
	
	Private _KnowHowInfo As String
	Public Property KnowHowInfo() As String
		Set(value As String)
			Me._KnowHowInfo = value
		End Set
		Get
			Return Me._KnowHowInfo
		End Get
	End Property
	
	''' <summary>
	''' PateVon and PateBis are Nullable(Of Date), so either end may be Nothing to leave the range
	''' open. Nothing checks that PateVon falls on or before PateBis.
	''' </summary>
	Private _PateVon As System.Nullable(Of Date)
	Public Property PateVon() As System.Nullable(Of Date)
		Set(value As System.Nullable(Of Date))
			Me._PateVon = value
		End Set
		Get
			Return Me._PateVon
		End Get
	End Property
	
	Private _PateBis As System.Nullable(Of Date)
	Public Property PateBis() As System.Nullable(Of Date)
		Set(value As System.Nullable(Of Date))
			Me._PateBis = value
		End Set
		Get
			Return Me._PateBis
		End Get
	End Property
	
	Private _Notiz As String
	Public Property Notiz() As String
		Set(value As String)
			Me._Notiz = value
		End Set
		Get
			Return Me._Notiz
		End Get
	End Property
End Class
