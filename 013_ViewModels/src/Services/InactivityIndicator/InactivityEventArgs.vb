Namespace Services.InactivityIndicator
''' <summary>
''' Not an EventArgs subclass; ElapsedIdleSeconds is a plain public field.
''' </summary>
Public Class InactivityEventArgs

    ''' <summary>
    ''' How many seconds have elapsed since last keyboard/mouse interaction.
    ''' </summary>
    Public ElapsedIdleSeconds As Integer

End Class

End Namespace
