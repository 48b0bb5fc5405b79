''' <summary>
''' Checks that the reindex and reset items of the advanced menu both wipe the service's index and
''' start the service again, while only reindex keeps the synced folder's files.
''' </summary>
Public Class AdvancedTests
    Inherits ServiceTest

    <Theory>
    <InlineData("&Réindexer", True)>
    <InlineData("&Reset", False)>
    Public Sub ReindexAndResetDeleteTheIndexThenStartTheServiceAgain(ByVal Item As String, ByVal FolderKept As Boolean)
        Dim Home As String = Prepare("[MAIN]" & vbLf & "Minimize=False" & vbLf & "StartSync=True")
        Dim Form As New PopupForm
        WaitForService()
        ' The service rebuilds its index only when the index folder is missing, so this file
        ' disappears only if that whole folder was deleted.
        File.WriteAllText(Path.Combine(Home, "Syncthing", "index", "old"), "")
        File.WriteAllText(Path.Combine(Home, "NorvoNix", "kept"), "")

        Assert.Equal({"RESET", "..."}, Answering(Sub() MenuItem(Form, "&Avancé", Item).PerformClick()))

        WaitForService()
        Assert.False(File.Exists(Path.Combine(Home, "Syncthing", "index", "old")))
        Assert.Equal(FolderKept, File.Exists(Path.Combine(Home, "NorvoNix", "kept")))
    End Sub

End Class
