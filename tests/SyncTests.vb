''' <summary>
''' Drives the service through the form's button, the saved StartSync setting and the menu items,
''' then checks that the service starts, restarts, stops and ends on quit, and that the launcher
''' file gets run. Each test waits on the service's process count and model answer rather than on
''' the form itself.
''' </summary>
Public Class SyncTests
    Inherits ServiceTest

    ''' <summary>
    ''' The setting is left open so that each test appends True or False for StartSync.
    ''' </summary>
    Private Const Cfg As String = "[MAIN]" & vbLf & "Minimize=False" & vbLf & "StartWindows=False" & vbLf & "StartSync="

    <Fact>
    Public Sub StartSyncStartsTheServiceAndRestartsARunningOne()
        Prepare(Cfg & "False")
        Dim First As New PopupForm
        First.Show()

        First.Button1.PerformClick()
        WaitForService()

        For Each Time As Integer In {1, 2, 3}
            ' The highest process id is taken as the serving copy's. A restart makes the monitor
            ' start a new copy, which the test expects to show up as a different highest id.
            Dim Serving As Integer = Process.GetProcessesByName("syncthing").Max(Function(P) P.Id)
            MenuItem(New PopupForm, "&Démarrer la synchro").PerformClick()
            WaitFor(Function() Process.GetProcessesByName("syncthing").Max(Function(P) P.Id) <> Serving)
            WaitForService()
        Next
    End Sub

    <Fact>
    Public Sub StartSyncInTheSettingsStartsTheServiceWithBrasaNex()
        Prepare(Cfg & "True")
        Dim Form As New PopupForm

        WaitForService()
    End Sub

    <Fact>
    Public Sub StopSyncEndsBothServiceProcessesEachTime()
        Prepare(Cfg & "False")
        Dim Form As New PopupForm
        Form.Show()

        For Each Time As Integer In {1, 2, 3}
            Form.Button1.PerformClick()
            WaitForService()
            MenuItem(Form, "&Stopper la synchro").PerformClick()
            ' Both the monitor and the serving copy must end, and the loop checks that the service
            ' can be started again after each stop.
            WaitFor(Function() Running() = 0)
        Next
        Assert.Equal("BrasaNex: Synchro stoppée", Form.Label1.Text)
    End Sub

    <Fact>
    Public Sub QuitStopsTheServiceAndEndsBrasaNex()
        Prepare(Cfg & "True")
        Dim Form As New PopupForm
        WaitForService()

        MenuItem(Form, "&Quitter").PerformClick()
        ' Application.Exit leaves a quit message that would end the next test's message box.
        Application.DoEvents()

        Assert.True(Form.IsDisposed)
        WaitFor(Function() Running() = 0)
    End Sub

    <Fact>
    Public Sub StartNorvoNixRunsHyperSpin()
        Dim Home As String = Prepare(Cfg & "False")
        ' A shell script under the launcher's name that leaves a .ran file beside itself, which
        ' proves it was run.
        File.WriteAllText(Path.Combine(Home, "NorvoNix", "HyperSpin.exe"), "#!/bin/sh" & vbLf & "touch ""$0.ran""" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(Home, "NorvoNix", "HyperSpin.exe")).WaitForExit()

        MenuItem(New PopupForm, "Start &NorvoNix").PerformClick()

        WaitFor(Function() File.Exists(Path.Combine(Home, "NorvoNix", "HyperSpin.exe.ran")))
    End Sub

End Class
