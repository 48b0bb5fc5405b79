' Shows a notify icon's balloon tip, waits about the given timeout in one-millisecond sleeps, then
' hides and reshows the icon; a zero or negative timeout does nothing.
Option Strict On
Option Explicit On

Imports System
Imports System.Windows.Forms


Public Class NotifyIconThreading

    Public Shared Sub showBalloonThread(ByVal TimeoutReference As Integer, ByRef NotifyIconReference As NotifyIcon)
        If TimeoutReference <= 0 Then
            Exit Sub
        End If
        Dim cpt As Integer = 0

        NotifyIconReference.ShowBalloonTip(TimeoutReference)
        While cpt < TimeoutReference
            Threading.Thread.Sleep(1)
            cpt += 1
        End While
        ' Workaround to prevent the notify icon from hanging after
        ' ShowBalloonTip is called.
        NotifyIconReference.Visible = False
        NotifyIconReference.Visible = True
    End Sub
    
End Class
