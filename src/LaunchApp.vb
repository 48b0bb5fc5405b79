Option Strict On
Option Explicit On

Imports BrasaNex.PopupForm

Public Module LaunchApp
    Sub Main()

        Application.EnableVisualStyles()

        Try
            Dim processCollection As Process() = Process.GetProcessesByName("BrasaNex")


            ' The list includes this process itself, so a count above one means another instance
            ' named BrasaNex is already running.
            If processCollection.Count() > 1 Then
                MessageBox.Show("BrasaNex semble déjà fonctionner. Vérifiez le System tray!", "Attention !!!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button2)
            Else
                Application.Run(New PopupForm)
            End If
        Catch
        End Try

    End Sub

End Module
