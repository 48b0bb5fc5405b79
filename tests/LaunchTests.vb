''' <summary>
''' Starts the installed program twice, waits until both processes run, then checks that running the
''' launcher's Main in this process shows only an Attention message box, and kills both instances
''' afterwards.
''' </summary>
Public Class LaunchTests
    Inherits ServiceTest

    <Fact>
    Public Sub ASecondStartWhileBrasaNexRunsOnlyWarns()
        Prepare("[MAIN]" & vbLf & "Minimize=False" & vbLf & "StartSync=False")
        Dim Installed As String = New PopupForm().BrasaNexEXE
        Dim Instances As Process() = {Process.Start(Installed), Process.Start(Installed)}
        Try
            WaitFor(Function() Process.GetProcessesByName("BrasaNex").Length = 2)

            Assert.Equal({"Attention !!!"}, Answering(AddressOf LaunchApp.Main))
        Finally
            For Each Instance As Process In Instances
                Instance.Kill()
            Next
        End Try
    End Sub

End Class
