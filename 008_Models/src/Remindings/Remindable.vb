' Minimal IRemindable implementation whose constructor sets the name, RTF text and optional date,
' which stays Nothing when omitted.
Namespace Remindings
    Public Class Remindable
        Implements IRemindable

        Public Sub New(name As String, rtfText As String, Optional [date] As Date? = Nothing)
            Me.Name = name
            Me.RtfText = rtfText
            Me.Date = [date]
        End Sub

        Public Property Name As String Implements IRemindable.Name
        Public Property RtfText As String Implements IRemindable.RtfText
        Public Property [Date] As Date? Implements IRemindable.Date
    End Class
End Namespace
