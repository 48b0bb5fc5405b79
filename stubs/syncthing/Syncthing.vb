' Stand-in for the Syncthing service that BrasaNex starts, stops and watches; not the real one.
' "syncthing.exe -gui-apikey=KEY -no-browser -home=DIR" runs as two processes: this first one
' starts a copy of itself that serves, starts it again when it ends for a restart, and ends with
' it otherwise. The serving copy reads DIR\config.xml, keeps in DIR\index the list of files each
' folder held when the index was written, and answers on gui/address:
'   GET  /rest/model?folder=ID               the folder's counts and state, as compact JSON
'   POST /rest/restart, POST /rest/shutdown  with header X-API-Key equal to KEY
Option Strict On
Option Explicit On

Imports System.Net
Imports System.Xml

Module Syncthing

    Const RestartCode As Integer = 3
    Const ServingCopy As String = "STANDIN_SERVING"

    Function Main(ByVal Args() As String) As Integer
        Dim ApiKey As String = "", Home As String = ""
        For Each Arg As String In Args
            If Arg.StartsWith("-gui-apikey=") Then ApiKey = Arg.Substring("-gui-apikey=".Length)
            If Arg.StartsWith("-home=") Then Home = Arg.Substring("-home=".Length)
        Next
        If Environment.GetEnvironmentVariable(ServingCopy) Is Nothing Then Return Monitor(Args)
        ' Mono at times hangs on its way out after the listener has served, so the serving copy
        ' ends at once with its code.
        Dim Code As Integer = Serve(ApiKey, Home)
        _exit(Code)
        Return Code
    End Function

    Declare Sub _exit Lib "libc" (ByVal Code As Integer)

    Function Monitor(ByVal Args() As String) As Integer
        Dim Info As New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName, String.Join(" ", Args.Select(Function(Arg) """" & Arg & """")))
        Info.UseShellExecute = False
        Info.EnvironmentVariables(ServingCopy) = "1"
        Do
            Using Copy As Process = Process.Start(Info)
                Copy.WaitForExit()
                If Copy.ExitCode <> RestartCode Then Return Copy.ExitCode
            End Using
        Loop
    End Function

    Function Serve(ByVal ApiKey As String, ByVal Home As String) As Integer
        Dim Config As New XmlDocument
        Config.Load(Path.Combine(Home, "config.xml"))
        Dim Folders As New Dictionary(Of String, String)
        For Each Folder As XmlElement In Config.SelectNodes("/configuration/folder")
            Folders(Folder.GetAttribute("id")) = Folder.GetAttribute("path")
            Directory.CreateDirectory(Folder.GetAttribute("path"))
        Next
        Dim Index As String = Path.Combine(Home, "index")
        If Not Directory.Exists(Index) Then
            Directory.CreateDirectory(Index)
            For Each Folder As KeyValuePair(Of String, String) In Folders
                File.WriteAllLines(Path.Combine(Index, Folder.Key), FilesIn(Folder.Value))
            Next
        End If

        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://" & Config.SelectSingleNode("/configuration/gui/address").InnerText & "/")
        Listener.Start()
        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Dim Request As HttpListenerRequest = Context.Request
            Dim Command As String = Request.HttpMethod & " " & Request.Url.AbsolutePath
            If Command = "GET /rest/model" Then
                Dim Id As String = Request.QueryString("folder")
                If Id IsNot Nothing AndAlso Folders.ContainsKey(Id) Then
                    Answer(Context, 200, Model(Path.Combine(Index, Id), Folders(Id)))
                Else
                    Answer(Context, 404, "no such folder")
                End If
            ElseIf Command = "POST /rest/restart" Or Command = "POST /rest/shutdown" Then
                If Request.Headers("X-API-Key") = ApiKey Then
                    Answer(Context, 200, "")
                    Listener.Close()
                    Return If(Command = "POST /rest/restart", RestartCode, 0)
                End If
                Answer(Context, 403, "wrong API key")
            Else
                Answer(Context, 404, "not found")
            End If
        Loop
    End Function

    ''' <summary>
    ''' needFiles counts the indexed files that the folder no longer holds; it comes before state,
    ''' which is not the last key.
    ''' </summary>
    Function Model(ByVal IndexFile As String, ByVal Folder As String) As String
        Dim Indexed() As String = New String() {}
        Dim Version As Long = 0
        If File.Exists(IndexFile) Then
            Indexed = File.ReadAllLines(IndexFile)
            Version = File.GetLastWriteTimeUtc(IndexFile).Ticks \ TimeSpan.TicksPerSecond
        End If
        Dim Local() As String = FilesIn(Folder)
        Dim Need As Integer = Indexed.Except(Local).Count()
        Return "{""globalFiles"":" & Indexed.Length & ",""localFiles"":" & Local.Length & ",""needFiles"":" & Need &
               ",""state"":""" & If(Need > 0, "syncing", "idle") & """,""version"":" & Version & "}"
    End Function

    Function FilesIn(ByVal Folder As String) As String()
        If Not Directory.Exists(Folder) Then Return New String() {}
        Return Directory.GetFiles(Folder, "*", SearchOption.AllDirectories).Select(Function(F) F.Substring(Folder.Length).TrimStart("/"c, "\"c)).ToArray()
    End Function

    Sub Answer(ByVal Context As HttpListenerContext, ByVal Code As Integer, ByVal Text As String)
        Dim Body() As Byte = System.Text.Encoding.UTF8.GetBytes(Text)
        Context.Response.StatusCode = Code
        Context.Response.ContentType = "application/json"
        Context.Response.OutputStream.Write(Body, 0, Body.Length)
        Context.Response.Close()
    End Sub

End Module
