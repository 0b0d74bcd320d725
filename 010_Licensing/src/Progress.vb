Option Strict On
Option Explicit On
''' <summary>
''' Every callback starts as a private no-op, so callers can invoke them without null checks. A host
''' replaces the public fields with its own handlers to drive a real progress bar.
''' </summary>
Public Class Progress
    Implements IDisposable

    ''' <summary>
    ''' This enables logging without dependency to an external log class.
    ''' </summary>
    ''' <remarks>
    ''' Defaults to no-operation
    ''' </remarks>
    Public SetText As SetTextDelegate = AddressOf SetTextDummy
    Public Delegate Sub SetTextDelegate(ByVal Text As String)

    Public GetText As GetTextDelegate = AddressOf GetTextDummy
    Public Delegate Function GetTextDelegate() As String

    Public HideText As HideTextDelegate = AddressOf HideTextDummy
    Public Delegate Sub HideTextDelegate()

    Public InitProgress As InitProgressDelegate = AddressOf InitProgressDummy
    Public Delegate Sub InitProgressDelegate(ByVal Minimum As Int32, ByVal Maximum As Int32, ByVal Value As Int32, ByVal [Step] As Int32, ByVal Visible As Boolean)

    Public PerformStep As PerformStepDelegate = AddressOf PerformProgressDummy
    Public Delegate Sub PerformStepDelegate()

    Public HideProgress As HideProgressDelegate = AddressOf HideProgressDummy
    Public Delegate Sub HideProgressDelegate()

    Public SetValue As SetValueDelegate = AddressOf SetValueDummy
    Public Delegate Sub SetValueDelegate(ByVal Value As Int32)

    Public GetValue As GetValueDelegate = AddressOf GetValueDummy
    Public Delegate Function GetValueDelegate() As Int32

    Public SetMaximum As SetMaximumDelegate = AddressOf SetMaximumDummy
    Public Delegate Sub SetMaximumDelegate(ByVal Maximum As Int32)

    Public Getmaximum As GetMaximumDelegate = AddressOf GetMaximumDummy
    Public Delegate Function GetMaximumDelegate() As Int32


    Public ShowProgress As ShowProgressDelegate = AddressOf ShowProgressDummy
    Public Delegate Sub ShowProgressDelegate()


    ''' <summary>
    ''' Used to create external Progressbar - as done in {SupportTools} application
    ''' </summary>
    ''' <value>corresponding to External Progressbar control property</value>
    ''' <returns>corresponding to External Progressbar control property</returns>
    ''' <remarks></remarks>
    Public Property Value As Int32
        Get
            ' Until a host supplies GetValue, this returns 0 whatever was set.
            Return GetValue.Invoke
        End Get
        Set(value As Int32)
            SetValue.Invoke(value)
        End Set
    End Property

    ''' <summary>
    ''' Used to create external Progressbar Text - as done in {SupportTools} application
    ''' </summary>
    ''' <value>corresponding to External Progressbar Text control property</value>
    ''' <returns>corresponding to External Progressbar Text control property</returns>
    ''' <remarks></remarks>
    Public Property Text As String
        Get
            Return GetText.Invoke
        End Get
        Set(value As String)
            SetText.Invoke(value)
        End Set
    End Property

    ''' <summary>
    ''' Used to create external Progressbar Maximum - as done in {SupportTools} application
    ''' </summary>
    ''' <value>corresponding to External Progressbar Maximum control property</value>
    ''' <returns>corresponding to External Progressbar Maximum control property</returns>
    ''' <remarks></remarks>
    Public Property Maximum As Int32
        Get
            Return Getmaximum.Invoke
        End Get
        Set(value As Int32)
            SetMaximum.Invoke(value)
        End Set
    End Property


    Private Sub SetTextDummy(ByVal Text As String)

    End Sub

    ''' <summary>
    ''' Returns String.Empty rather than Nothing, so Text can be used without a null check before a
    ''' host attaches.
    ''' </summary>
    Private Function GetTextDummy() As String
        Return String.Empty
    End Function

    Private Sub HideTextDummy()

    End Sub

    Private Sub InitProgressDummy(ByVal Minimum As Int32, ByVal Maximum As Int32, ByVal Value As Int32, ByVal [Step] As Int32, ByVal Visible As Boolean)

    End Sub

    Private Sub PerformProgressDummy()

    End Sub

    Private Sub HideProgressDummy()

    End Sub

    Private Sub ShowProgressDummy()

    End Sub
    Private Sub SetValueDummy(ByVal Value As Int32)

    End Sub
    Private Function GetValueDummy() As Int32
        Return 0
    End Function

    Private Sub SetMaximumDummy(ByVal Maximum As Int32)

    End Sub
    Private Function GetMaximumDummy() As Int32
        Return 0
    End Function

    Private disposedValue As Boolean ' Ermittelt Redundanzaufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' After disposal these fields are Nothing, so the properties and direct Invoke
                ' calls throw NullReferenceException. ShowProgress is not cleared here.
                Me.SetText = Nothing
                Me.GetText = Nothing
                Me.HideText = Nothing
                Me.InitProgress = Nothing
                Me.PerformStep = Nothing
                Me.HideProgress = Nothing
                Me.SetValue = Nothing
                Me.GetValue = Nothing
                Me.SetMaximum = Nothing
                Me.Getmaximum = Nothing
            End If
        End If
        ' Set unconditionally, so a second Dispose call does nothing more.
        Me.disposedValue = True
    End Sub

    ' Diesen Code hinzufügen, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
