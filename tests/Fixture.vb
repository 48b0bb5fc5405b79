<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points LocalApplicationData at a new folder (XDG_DATA_HOME) that holds Syncthing\config.xml,
''' whose NorvoNix folder is Home\NorvoNix, and BrasaNex.cfg.
''' </summary>
Module Fixture
    ''' <summary>
    ''' Each call makes a fresh random folder. The Other folder's directory is left for the service
    ''' to create, the gui address defaults to the one Model queries, and the API key is k.
    ''' </summary>
    Public Function Prepare(ByVal Cfg As String, Optional ByVal Address As String = "127.0.0.1:8080") As String
        Dim Home As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(Home, "Syncthing"))
        Directory.CreateDirectory(Path.Combine(Home, "NorvoNix"))
        File.WriteAllText(Path.Combine(Home, "Syncthing", "config.xml"),
            "<configuration><folder id=""Other"" path=""" & Home & "/Other""/>" &
            "<folder id=""NorvoNix"" path=""" & Home & "/NorvoNix""/>" &
            "<gui><address>" & Address & "</address><apikey>k</apikey></gui></configuration>")
        File.WriteAllText(Path.Combine(Home, "Syncthing", "BrasaNex.cfg"), Cfg)
        ' The variable is process-wide, which is one reason test parallelization is turned off
        ' above.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Home)
        Return Home
    End Function
End Module
