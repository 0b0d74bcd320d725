' Decides whether the user role given at construction may edit period-end closings, reading that
' role and its customization settings through a new context on every call. Only the customization
' object with id 601 is consulted.
Option Strict On
Option Explicit On

Imports Lorvator.DataModels.HumanResources
Imports System.Runtime.CompilerServices
Imports System.Data.Entity
Imports ViewModels.PeriodEndClosing.Commands

Namespace PeriodEndClosing
    Public Class UserCanEditPeriodEndClosingsCommand
        Implements IUserCanEditPeriodEndClosingsCommand
        Private _contextFactory As Func(Of Entities)
        Private _userroleId As Guid
        Private Const idAllowEditPeriodEndClosings As Integer = 601

        Public Sub New(contextFactory As Func(Of Entities), userroleId As Guid)
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
            _userroleId = userroleId
        End Sub

        Public Function CanEdit() As Boolean Implements IUserCanEditPeriodEndClosingsCommand.CanEdit
            Using context = _contextFactory.Invoke()
                ' Opening the connection by hand keeps one connection for both queries below until
                ' the context is disposed.
                context.Database.Connection.Open()
                Dim role = context.FST_BenutzerrollenSet.FirstOrDefault(Function(s) s.BenutzerrolleUID = _userroleId)
                If role Is Nothing Then Return False
                Dim roleCustomization = role.FST_Rollen?.FST_Rollen_CustomizationObjects?.FirstOrDefault(Function(x) x.CustomizationObjects.Id = idAllowEditPeriodEndClosings)
                Dim customizationObject = context.CustomizationObjectsSet.FirstOrDefault(Function(x) x.Id = idAllowEditPeriodEndClosings)
                ' The role's own Sichtbar wins, then the object's DefaultSichtbarkeit; if both are
                ' Nothing, editing is allowed, whereas an unknown role (above) is refused.
                Return If(roleCustomization?.Sichtbar, customizationObject?.DefaultSichtbarkeit).GetValueOrDefault(True)
            End Using
        End Function
    End Class
End Namespace
