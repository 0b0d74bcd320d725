' Shortens a file path to fit a pixel width, measuring it with a given font through the Windows
' shell path-compaction API, then shows the result in a control. The overloads all lead to the
' five-argument CompactPathToControl, which calls CompactPath and keeps the full path on the
' control.
Option Explicit On
Option Strict On

Imports System.Text
Imports System.IO
Imports System.Drawing

Namespace MelsaTix
    Public NotInheritable Class Functions
        Private Declare Auto Function SelectObject Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal hgdiobj As IntPtr) As IntPtr
        Private Declare Auto Function PathCompactPath Lib "shlwapi.dll" (ByVal hDC As IntPtr, ByVal pszPath As StringBuilder, ByVal dx As Integer) As Boolean
        Private Declare Auto Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean

        Public Shared Function CompactPathToControl(path As String, ctrl As Control, ShowToolTip As Boolean) As Control
            ' The width is 150 pixels less than the control's, so a 400-pixel control compacts to
            ' 250.
            Return CompactPathToControl(path, ctrl.Width - 150, ctrl, ctrl.Font, ShowToolTip)
        End Function

        Public Shared Function CompactPathToControl(path As String, ctrl As Control) As Control
            Return CompactPathToControl(path, ctrl.Width - 150, ctrl, ctrl.Font, True)
        End Function

        Public Shared Function CompactPathToControl(path As String, width As Integer, ctrl As Control, usedFont As Font, showToolTip As Boolean) As Control
            ' A new ToolTip is created on every call.
            Dim ttMain As New ToolTip

            ctrl.Text = CompactPath(path, width, ctrl, usedFont)

            ' Tag holds the full path, so callers can still read it after Text is shortened.
            ctrl.Tag = path

            If showToolTip Then ttMain.SetToolTip(ctrl, path)

            Return ctrl
        End Function

        Public Shared Function CompactPathToControl(path As String, width As Integer, ctrl As Control, usedFont As Font) As Control
            Return CompactPathToControl(path, width, ctrl, usedFont, True)
        End Function

        Public Shared Function CompactPath(path As String, width As Integer, ctrl As Control, usedFont As Font) As String
            Dim buff As New StringBuilder(300)
            buff.Insert(0, path)
            Try
                Using g As Graphics = ctrl.CreateGraphics()
                    Dim hdc As IntPtr = g.GetHdc()
                    ' The device context goes back to the Graphics even when a call below throws.
                    Try
                        Dim hfont As IntPtr = usedFont.ToHfont()
                        ' Selecting the font makes PathCompactPath measure with it and not with
                        ' the device context's default.
                        SelectObject(hdc, hfont)
                        PathCompactPath(hdc, buff, width)
                        ' ToHfont creates a GDI handle, so it is freed here once the path is
                        ' measured.
                        DeleteObject(hfont)
                    Finally
                        g.ReleaseHdc(hdc)
                    End Try
                End Using
            Catch ex As System.Exception

            End Try

            ' Errors are swallowed, so a failure before compaction returns the path unchanged.
            Return buff.ToString
        End Function

    End Class

End Namespace
