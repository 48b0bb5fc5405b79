''' <summary>
''' Checks how a new form reads the saved settings and the service's config.xml, and how a changed
''' checkbox is written back to the settings file and the registry.
''' </summary>
Public Class ConfigTests

    <Fact>
    Public Sub StartReadsTheServiceAddressTheFolderAndTheCheckboxes()
        Dim Home As String = Prepare("[MAIN]" & vbLf & "Minimize=False" & vbLf & "StartSync=False" & vbLf & "StartWindows=False", "127.0.0.1:9999")
        Dim Form As New PopupForm

        Assert.Equal("http://127.0.0.1:9999", Form.STWeb)
        ' The expected path is the folder's path from config.xml, then a backslash and the
        ' launcher file's name.
        Assert.Equal(Home & "/NorvoNix\HyperSpin.exe", Form.GetHFSBOXPATH(Form.SyncThingXML))
        Assert.False(Form.CheckBox3.Checked)
        Assert.False(Form.CheckBox2.Checked)
        Assert.False(Form.CheckBox1.Checked)
    End Sub

    <Fact>
    Public Sub ChangingACheckboxRewritesTheFileAndAMissingKeyIsTakenAsTrue()
        Prepare("[MAIN]" & vbLf & "StartSync=False" & vbLf & "StartWindows=False")
        Dim Form As New PopupForm
        Form.IsLoading = False

        Form.CheckBox2.Checked = True

        ' StartSync and StartWindows keep their places from the file, while the missing Minimize
        ' key comes back as True and is appended after them, followed by the Forums key.
        Assert.Equal({"[MAIN]", "StartSync=True", "StartWindows=False", "Minimize=True", "Forums=http://forums.example"},
                     File.ReadAllLines(Form.ConfigFile))
    End Sub

    <Fact>
    Public Sub StartWithWindowsWritesThenDeletesTheRunEntry()
        Prepare("[MAIN]" & vbLf & "Minimize=False" & vbLf & "StartSync=False" & vbLf & "StartWindows=False")
        Dim Form As New PopupForm
        Form.IsLoading = False
        ' Reads the BrasaNex value under the current user's Run key; Nothing means the value is
        ' absent.
        Dim Run As Func(Of Object) = Function() My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run").GetValue("BrasaNex")

        Form.CheckBox1.Checked = True
        Assert.Equal(Form.BrasaNexEXE, Run())

        Form.CheckBox1.Checked = False
        Assert.Null(Run())

        ' A start with StartWindows=False saved leaves the entry away.
        Dim Again As New PopupForm
        Assert.Null(Run())
    End Sub

End Class
