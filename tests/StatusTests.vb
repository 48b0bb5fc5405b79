Imports System.Reflection

Public Class StatusTests
    Inherits ServiceTest

    <Fact>
    Public Sub TheTimerShowsWhatTheServiceSaysOfTheNorvoNixFolder()
        ' These two files exist before the first start, so the service's new index lists exactly
        ' them.
        Dim Folder As String = Path.Combine(Prepare("[MAIN]" & vbLf & "Minimize=False" & vbLf & "StartSync=True"), "NorvoNix")
        File.WriteAllText(Path.Combine(Folder, "a.txt"), "")
        File.WriteAllText(Path.Combine(Folder, "b.txt"), "")
        Dim Form As New PopupForm
        WaitForService()
        Dim Status As Func(Of String) = Function()
                                            ' Calls the private tick handler directly so the label
                                            ' is refreshed at once instead of on the timer.
                                            GetType(PopupForm).GetMethod("Timer1_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {Nothing, EventArgs.Empty})
                                            Return Form.Label1.Text
                                        End Function

        ' The service reports 2 indexed, 2 local, none needed and idle; adding the launcher file
        ' is the only change before the up-to-date label.
        Assert.Equal("BrasaNex: Synchro démarrée (statut=activation en attente)", Status())
        File.WriteAllText(Path.Combine(Folder, "HyperSpin.exe"), "")
        Assert.Equal("BrasaNex: Synchro démarrée (statut=à jour !)", Status())
        File.Delete(Path.Combine(Folder, "a.txt"))
        File.Delete(Path.Combine(Folder, "b.txt"))
        ' Local now holds only the launcher file, so both indexed files count as needed and the
        ' service reports syncing with needFiles 2.
        Assert.Equal("BrasaNex: Synchro démarrée (statut=Synchro 2 fichiers)", Status())
        EndService()
        ' With both service processes gone the model request fails.
        Assert.Equal("BrasaNex: Synchro stoppée", Status())
    End Sub

End Class
