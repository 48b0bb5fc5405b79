' Runs NotifyIconThreading.showBalloonThread on a thread-pool thread through the delegate's
' BeginInvoke, so the caller isn't blocked while the balloon is shown and timed.
Imports System.Windows.Forms

Public Class NotifyIconHelper
    Delegate Sub delBalloon(ByVal TimeoutReference As Integer, ByRef NotifyIconReference As NotifyIcon)

    Public Shared Sub ShowBalloonPop(ByVal timeout As Integer, ByRef Notify_Icon As NotifyIcon)
        Dim bw As New delBalloon(AddressOf NotifyIconThreading.showBalloonThread)
        ' Execute the method using its BeginInvoke method.
        bw.BeginInvoke(timeout, Notify_Icon, Nothing, Nothing)
    End Sub
End Class
