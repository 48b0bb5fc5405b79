' Runs a tray-resident settings window that starts, stops and monitors a local syncthing process
' and shows the sync state of one folder. The constructor builds the tray menu, reads the
' syncthing config.xml for the GUI address and package path through LoadSTXML, loads or creates
' the INI settings, may start the process, and then starts a ten-second timer. Each tick calls
' CheckST, polls the REST model endpoint for the REPO folder, and rewrites TSState from its
' needFiles and state fields. SetIcons then maps STStarted and TSState onto the menu, buttons,
' label and icons. IsLoading keeps the checkbox handlers from saving until the first activation
' has finished, and ExitApplication is the shared shutdown path.
#Region "Imports"

Imports Microsoft.Win32
Imports System.IO
Imports System.Xml
Imports System.Net

#End Region

Public Class PopupForm

    ''' <summary>
    ''' These paths are built once, when the fields are initialised. ConfigFile and SyncThingXML are
    ''' derived from SyncThingConfigFolder at that moment, so changing the folder later does not
    ''' move them. BrasaNexEXE is the value written to the per-user Run key.
    ''' </summary>
    Public SyncThingEXE As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\Syncthing\syncthing.exe"
    Public SyncThingASSETS As String = "Assets"
    Public SyncThingConfigFolder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\Syncthing"
    Public ConfigFile As String = SyncThingConfigFolder & "\BrasaNex.cfg"
    Public BrasaNexEXE As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\Syncthing\BrasaNex.exe"
    Public SyncThingXML As String = SyncThingConfigFolder & "\config.xml"

    'Public member variables used by this form
    Public WithEvents proc As New Process
    ''' <summary>
    ''' The same ProcessStartInfo is reused for every launch, and startST overwrites its settings
    ''' each time. Going through cmd.exe /C means proc is the shell process, not syncthing itself.
    ''' </summary>
    Public start_info As New ProcessStartInfo("cmd.exe")
    Public WithEvents Tray As New NotifyIcon
    ''' <summary>
    ''' Stays True until the first Activated event. While it is True, checkbox changes, including
    ''' those made by LoadConfig, do not call SaveParameters.
    ''' </summary>
    Public IsLoading As Boolean = True

    'Timer variables
    Public STStarted As Boolean = False
    ''' <summary>
    ''' GetSTURL replaces this default. It is the base URL both for the REST polling in Timer1_Tick
    ''' and for opening the web interface.
    ''' </summary>
    Public STWeb As String = "http://127.0.0.1:8080"

    ''' <summary>
    ''' Declared WithEvents so Timer1_Tick is bound to it. ExitApplication sets it to Nothing, and
    ''' that assignment unhooks the handler.
    ''' </summary>
    Private WithEvents Timer1 As New Timer
    ''' <summary>
    ''' Holds the settings in memory between LoadConfig and SaveParameters. Keys added in memory
    ''' reach disk only when Save is called.
    ''' </summary>
    Private INICFG As New ModINI.IniFile
    ''' <summary>
    ''' Full path of the package executable returned by GetHFSBOXPATH. It is empty when no matching
    ''' folder is found or the XML read fails.
    ''' </summary>
    Dim NORVONIXPath As String
    ''' <summary>
    ''' Status text shown by SetIcons. Timer1_Tick sets it to the raw REST state and then may
    ''' rewrite it into a friendlier message.
    ''' </summary>
    Public TSState As String = "démarrage"
    ''' <summary>
    ''' Folder id used for both the config.xml lookup and the REST model query.
    ''' </summary>
    Public REPO As String = "NorvoNix"

    ' DECLARATION DU CODE KONAMI
    Dim keyorder As Object() = {Keys.Up, Keys.Up, Keys.Down, Keys.Down, Keys.Left, Keys.Right, Keys.Left, Keys.Right, Keys.B, Keys.A}
    ''' <summary>
    ''' Position in keyorder of the next expected key, from 0 to 9.
    ''' </summary>
    Dim index As Integer = 0
    ''' <summary>
    ''' One flag per matched position. A mismatching key clears every flag.
    ''' </summary>
    Dim sequence() As Boolean = {False, False, False, False, False, False, False, False, False, False}

    Public Sub New()
        ' Appel nécessaire pour le concepteur Windows Forms.
        InitializeComponent()
        ' KeyPreview lets PopupForm_KeyUp receive keys even when a child control has focus, which
        ' the key-sequence detection needs.
        Me.KeyPreview = True

        Me.Icon = My.Resources.brasanex_disabled

        ' The menu fields are declared without New, so they must be created here, before SetIcons
        ' or any handler touches them.
        mnuDisplayForm = New ToolStripMenuItem("&Configuration")
        mnuStartSync = New ToolStripMenuItem("&Démarrer la synchro")
        mnuStopSync = New ToolStripMenuItem("&Stopper la synchro")
        mnuWebSync = New ToolStripMenuItem("&Interface web")
        mnuStartBox = New ToolStripMenuItem("Start &NorvoNix")
        mnuSep0 = New ToolStripSeparator
        mnuSep1 = New ToolStripSeparator
        mnuSep2 = New ToolStripSeparator
        mnuExit = New ToolStripMenuItem("&Quitter")
        mnuHelp = New ToolStripMenuItem("&Forums MimeRel")
        mnuInfo = New ToolStripMenuItem("INFO")
        mnuAdvanced = New ToolStripMenuItem("&Avancé")
        mnuReset = New ToolStripMenuItem("&Reset")
        mnuReset.Image = My.Resources.Resources.warning_icon
        mnuCleanIndexes = New ToolStripMenuItem("&Réindexer")

        mnuAdvanced.DropDownItems.Add(mnuCleanIndexes)
        mnuAdvanced.DropDownItems.Add(mnuReset)

        MainMenu = New ContextMenuStrip
        MainMenu.Items.AddRange _
            (New ToolStripItem() _
            {mnuInfo, _
             mnuStartBox, _
             mnuSep0, _
             mnuStartSync, _
             mnuStopSync, _
             mnuWebSync, _
             mnuAdvanced, _
             mnuSep1, _
             mnuDisplayForm, _
             mnuHelp, _
             mnuSep2, _
             mnuExit})

        Tray.ContextMenuStrip = MainMenu
        Tray.Text = "BrasaNex"

        ' Bolds the info entry by deriving a font from another item's font.
        mnuInfo.Font = New Font(mnuHelp.Font, FontStyle.Bold)

        ' LoadSTXML returns False only when config.xml is missing. Otherwise the settings are
        ' loaded, and CheckBox2, as set by LoadConfig, decides whether syncthing is launched at
        ' startup.
        If LoadSTXML() = True Then
            LoadConfig()
            If CheckBox2.Checked = True Then
                startST()
            End If
        Else
            ExitApplication()
        End If

        ' The ten-second interval drives the periodic refresh of STStarted and TSState in
        ' Timer1_Tick.
        Timer1.Interval = 10000 ' 10 sec
        Timer1.Start()

    End Sub

    ''' <summary>
    ''' Fills the three checkboxes from the MAIN section. If a key is missing or cannot be converted
    ''' by CBool, its catch adds the key with True in memory only, and the checkbox keeps its
    ''' designer value. When the file does not exist, SaveParameters writes one from the current
    ''' checkbox states instead.
    ''' </summary>
    Private Sub LoadConfig()
        If File.Exists(ConfigFile) = True Then
            Try
                INICFG.Load(ConfigFile, False)

                ' Minimize
                Try
                    CheckBox3.Checked = CBool(INICFG.GetSection("MAIN").GetKey("Minimize").GetValue())
                Catch ex As Exception
                    INICFG.GetSection("MAIN").AddKey("Minimize").SetValue(True)
                End Try

                ' Start Syncthing
                Try
                    CheckBox2.Checked = CBool(INICFG.GetSection("MAIN").GetKey("StartSync").GetValue())
                Catch ex As Exception
                    INICFG.GetSection("MAIN").AddKey("StartSync").SetValue(True)
                End Try

                ' Start with Windows
                Try
                    CheckBox1.Checked = CBool(INICFG.GetSection("MAIN").GetKey("StartWindows").GetValue())
                    ' While start-with-Windows is on, the Run entry is rewritten on every load.
                    ' Registry errors are ignored here.
                    If CheckBox1.Checked = True Then
                        Try
                            My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True).SetValue(Application.ProductName, BrasaNexEXE)
                        Catch ex As Exception
                        End Try
                    End If

                Catch ex As Exception
                    INICFG.GetSection("MAIN").AddKey("StartWindows").SetValue(True)
                End Try

                ' Forums
                Try
                    ' The forum address is replaced by the fixed one on every load, both in the
                    ' text box and in the in-memory INI. Whatever the file held is discarded.
                    RichTextBox1.Text = "http://forums.example"
                    INICFG.GetSection("MAIN").GetKey("Forums").SetValue("http://forums.example")
                Catch ex As Exception
                    INICFG.GetSection("MAIN").AddKey("Forums").SetValue("http://forums.example")
                End Try

            Catch ex As Exception
                ' Reached when loading or reading the INI fails. Checkboxes that were not yet set
                ' keep their designer values.
                MsgBox("Erreur pendant la lecture du fichier config : " & ex.Message)
            End Try
        Else
            SaveParameters()
        End If
    End Sub

    ''' <summary>
    ''' Fails only on a missing config.xml. Read errors fall back to the default GUI address and an
    ''' empty package path, and the function still returns True.
    ''' </summary>
    Private Function LoadSTXML() As Boolean
        If File.Exists(SyncThingXML) = False Then
            MsgBox("La NorvoNix ne semble pas installée, c'est un pré-requis (" & SyncThingXML & ")", MsgBoxStyle.Critical, "Erreur")
            Return False
        End If

        Try
            Console.WriteLine("Launching GetSTURL function with param : " + SyncThingXML)
            ' GetSTURL catches its own XML errors, so this catch covers failures outside its try
            ' block, such as setting Label3.
            STWeb = GetSTURL(SyncThingXML)

        Catch ex As Exception
            Console.WriteLine("Error on GetSTURL function")
            STWeb = "http://127.0.0.1:8080"
        End Try


        Try
            ' NORVONIXPath stays empty when no folder has id REPO. Launching the package then
            ' fails silently, and the timer reports "activation en attente".
            NORVONIXPath = GetHFSBOXPATH(SyncThingXML)
        Catch ex As Exception
            NORVONIXPath = ""
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Rebuilds the settings file from the current control values. It deletes the old file, adds
    ''' the MAIN keys, saves, and then sets or removes the Run registry value to match CheckBox1.
    ''' </summary>
    Private Sub SaveParameters()
        Try
            If File.Exists(ConfigFile) Then
                File.Delete(ConfigFile)
            End If
            Application.DoEvents()

            ' Minimize
            INICFG.AddSection("MAIN")
            INICFG.GetSection("MAIN").AddKey("Minimize").SetValue(CheckBox3.Checked)

            ' Start Syncthing
            INICFG.GetSection("MAIN").AddKey("StartSync").SetValue(CheckBox2.Checked)
            INICFG.GetSection("MAIN").AddKey("StartWindows").SetValue(CheckBox1.Checked)

            ' Forums
            INICFG.GetSection("MAIN").AddKey("Forums").SetValue(RichTextBox1.Text)
            ' All four keys must be added before this Save, because the file was deleted above and
            ' is written only here.
            INICFG.Save(ConfigFile)

            ' Registry failures are swallowed in both branches, so the Run entry can disagree with
            ' the saved setting without any message.
            If CheckBox1.Checked = True Then
                Try
                    My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True).SetValue(Application.ProductName, BrasaNexEXE)
                Catch ex As Exception
                End Try
            Else
                Try
                    My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True).DeleteValue(Application.ProductName)
                Catch ex As Exception
                End Try

            End If


        Catch ex As Exception
            ' Shown when deleting or writing the file throws. Registry errors never reach this
            ' catch.
            MsgBox("Erreur pendant la sauvegarde du fichier config (il faut exécuter en ADMIN): " & ex.Message)
        End Try
    End Sub


    Private Sub CancelFormButton_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles CancelFormButton.Click
        ' Hides to the tray instead of closing, so syncthing and the timer keep running.
        Me.Visible = False
        Tray.Visible = True
        SetIcons()
    End Sub

    Private Sub PopupForm_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' The first activation applies the Minimize setting, either hiding to the tray with a
        ' balloon or showing the window with no tray icon. Clearing IsLoading afterwards is what
        ' lets later checkbox changes be saved.
        If IsLoading = True Then

            If CheckBox3.Checked = True Then
                Me.Visible = False
                Tray.Visible = True
                balloonPop(3000, "BrasaNex placé ici !", "Info")
            Else
                Me.Visible = True
                Tray.Visible = False
            End If
            IsLoading = False
        End If
        SetIcons()
        If CheckBox3.Checked = True And Me.Visible = False Then
            balloonPop(3000, "BrasaNex placé ici !", "Info")
        End If
    End Sub

    Private Sub PopupForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Minimizing is turned into hide-to-tray, so the window never sits minimized on the
        ' taskbar.
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Visible = False
            Tray.Visible = True
            SetIcons()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles Button1.Click
        startST()
        SetIcons()
    End Sub

    ''' <summary>
    ''' If CheckST finds syncthing already running, a restart request is sent through ModSyncThing
    ''' instead of launching a second copy. Otherwise the GUI assets variable is set and
    ''' syncthing.exe is launched hidden through cmd.exe, with the API key, no browser, and the
    ''' config folder as its home.
    ''' </summary>
    Private Sub startST()

        'Check if Syncthing is running
        CheckST()

        If STStarted = True Then
            ModSyncThing.POSTrestart()
        Else

            ' The variable is written only when the current process lacks it. The Process-scope
            ' write is the one the child inherits, because User and Machine scope writes do not
            ' update this process's environment block.
            If System.Environment.GetEnvironmentVariable("STGUIASSETS") Is Nothing = True Then
                System.Console.WriteLine("Setting ENV STGUIASSETS to gui")
                Environment.SetEnvironmentVariable("STGUIASSETS", "gui", EnvironmentVariableTarget.User)
                ' Only an administrator may write the machine-scope value.
                Try
                    Environment.SetEnvironmentVariable("STGUIASSETS", "gui", EnvironmentVariableTarget.Machine)
                Catch ex As Exception
                End Try
                Environment.SetEnvironmentVariable("STGUIASSETS", "gui", EnvironmentVariableTarget.Process)

            End If

            start_info.WorkingDirectory = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\Syncthing"
            ' The API key and home folder are wrapped in quotes, so a space in the local
            ' application data path does not split the argument.
            start_info.Arguments = "/C syncthing.exe -gui-apikey=""" + ModSyncThing.APIKEY + """ -no-browser -home=""" + SyncThingConfigFolder + """"
            System.Console.WriteLine("Starting SyncThing : " + SyncThingConfigFolder)
            start_info.UseShellExecute = False
            start_info.CreateNoWindow = True
            start_info.RedirectStandardOutput = False
            start_info.RedirectStandardError = False
            proc.StartInfo = start_info

            Try
                proc.Start()
                ' STStarted is set as soon as Start returns, before syncthing is actually serving.
                ' The next tick's CheckST recomputes it from the process list.
                STStarted = True
                TSState = "démarrage"
            Catch ex As Exception
                MsgBox("L'installation de la NorvoNix est un pré-requis pour la bonne exécution de BrasaNex." & vbCrLf & "Le programme va s'arrêter", MsgBoxStyle.Critical, "Erreur")
                ' A failed launch ends the application. Exit Sub skips the trailing SetIcons,
                ' which would otherwise run on a disposed form.
                ExitApplication()
                Exit Sub
            End Try
        End If
        SetIcons()


    End Sub

    Private Sub PopupForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Hides the tray icon so it does not remain in the notification area after the form is
        ' gone, then runs the shared shutdown.
        If Me.Disposing Then
            Tray.Visible = False
            ExitApplication()
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        KillSyncThing()
        SetIcons()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Shares the menu handler, so the button and the menu open the same address.
        Mnu_WebSync(sender, e)
    End Sub

    ''' <summary>
    ''' Sends the shutdown request first, then hides the tray, drops the INI, timer and process
    ''' references, disposes the form, and ends the message loop. Clearing Timer1 unhooks its Tick
    ''' handler, so no refresh runs during teardown.
    ''' </summary>
    Public Sub ExitApplication()
        KillSyncThing()
        Tray.Visible = False
        INICFG = Nothing
        Timer1 = Nothing
        proc = Nothing
        Me.Dispose()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' On success the state is left as it is. If the restart request throws, the process is marked
    ''' as started with the status text set to the started wording.
    ''' </summary>
    Sub RestartSyncThing()

        Try
            ModSyncThing.POSTrestart()
        Catch ex As Exception
            STStarted = True
            TSState = "Démarré"
        End Try

    End Sub

    ''' <summary>
    ''' The Finally block marks syncthing as stopped even when the shutdown request fails. If the
    ''' process is in fact still running, the next tick's CheckST can set STStarted back.
    ''' </summary>
    Sub KillSyncThing()

        Try
            ModSyncThing.POSTshutdown()
        Catch ex As Exception
        Finally
            STStarted = False
            TSState = "Arrêté"
        End Try

    End Sub


#Region "Menu & Tray"


    ''' <summary>
    ''' Assigned to Tray.ContextMenuStrip in the constructor, so it is the menu shown on
    ''' right-click.
    ''' </summary>
    Public WithEvents MainMenu As ContextMenuStrip

    Private WithEvents mnuDisplayForm As ToolStripMenuItem
    Public WithEvents mnuStartSync As ToolStripMenuItem
    Public WithEvents mnuStopSync As ToolStripMenuItem
    Public WithEvents mnuWebSync As ToolStripMenuItem
    Private WithEvents mnuSep0 As ToolStripSeparator
    Private WithEvents mnuSep1 As ToolStripSeparator
    Private WithEvents mnuSep2 As ToolStripSeparator
    Private WithEvents mnuExit As ToolStripMenuItem
    Private WithEvents mnuHelp As ToolStripMenuItem
    Private WithEvents mnuInfo As ToolStripMenuItem
    Private WithEvents mnuStartBox As ToolStripMenuItem
    ''' <summary>
    ''' Has no WithEvents because it only hosts the re-index and reset sub-items and has no click
    ''' handler.
    ''' </summary>
    Dim mnuAdvanced As ToolStripMenuItem
    Private WithEvents mnuReset As ToolStripMenuItem
    Private WithEvents mnuCleanIndexes As ToolStripMenuItem




    ''' <summary>
    ''' The single place that maps STStarted and TSState onto the UI. Start controls are enabled
    ''' only while stopped, and stop and web controls only while started. Every state change
    ''' elsewhere is followed by a call here.
    ''' </summary>
    Public Sub SetIcons()

        mnuStartBox.Image = My.Resources.Resources.icone_norvonix_64.ToBitmap

        If STStarted = True Then
            ' NotifyIcon.Text throws when the text exceeds its length limit, and a long status
            ' string can reach it. The catch then falls back to texts without the status.
            Try
                mnuInfo.Text = "BrasaNex: démarrée (statut=" & TSState & ")"
                Tray.Text = "Synchro démarrée (statut=" & TSState & ")"
            Catch ex As Exception
                mnuInfo.Text = "BrasaNex: démarrée"
                Tray.Text = "Synchro démarrée"
            End Try
            Label1.Text = "BrasaNex: Synchro démarrée (statut=" & TSState & ")"

            mnuInfo.Image = My.Resources.Resources.brasanex_enabled.ToBitmap
            Me.Icon = My.Resources.brasanex_enabled
            Tray.Icon = My.Resources.brasanex_enabled

            Button1.Enabled = False
            Button2.Enabled = True
            Button3.Enabled = True


            mnuStopSync.Enabled = True
            mnuWebSync.Enabled = True
            mnuStartSync.Enabled = False
        Else
            mnuInfo.Text = "BrasaNex: Synchro stoppée"
            Tray.Text = "Synchro stoppée"
            Label1.Text = "BrasaNex: Synchro stoppée"
            mnuInfo.Image = My.Resources.Resources.brasanex_disabled.ToBitmap
            Me.Icon = My.Resources.brasanex_disabled
            Tray.Icon = My.Resources.brasanex_disabled

            Button1.Enabled = True
            Button2.Enabled = False
            Button3.Enabled = False

            mnuStopSync.Enabled = False
            mnuWebSync.Enabled = False
            mnuStartSync.Enabled = True
        End If


    End Sub

    Private Sub mnuDisplayForm_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles mnuDisplayForm.Click
        ' Shows and focuses the window and hides the tray icon. The tray comes back through
        ' cancel, close, minimize or the first-load path.
        Me.Visible = True
        Tray.Visible = False
        Me.Activate()
    End Sub


    Private Sub mnuExit_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles mnuExit.Click
        ExitApplication()
    End Sub


    Private Sub Tray_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Tray.DoubleClick
        Me.Visible = True
        Tray.Visible = False
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Hands STWeb to Process.Start as a file name, so the system opens it with the associated
    ''' browser. Any failure is ignored.
    ''' </summary>
    Private Sub Mnu_WebSync(sender As Object, e As EventArgs) Handles mnuWebSync.Click
        Try
            Dim sinfo As New ProcessStartInfo
            Dim p As New Process
            sinfo.FileName = STWeb
            p.StartInfo = sinfo
            p.Start()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Launches the package executable found by GetHFSBOXPATH.
    ''' </summary>
    Private Sub Mnu_StartBox(sender As Object, e As EventArgs) Handles mnuStartBox.Click
        Try
            Dim sinfo As New ProcessStartInfo
            Dim p As New Process
            sinfo.FileName = NORVONIXPath
            p.StartInfo = sinfo
            p.Start()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens whatever the forum text box holds, which LoadConfig sets to the fixed forum address.
    ''' </summary>
    Private Sub Mnu_Help(sender As Object, e As EventArgs) Handles mnuHelp.Click
        Try
            Dim sinfo As New ProcessStartInfo
            Dim p As New Process
            sinfo.FileName = RichTextBox1.Text
            p.StartInfo = sinfo
            p.Start()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Mnu_StartSync(sender As Object, e As EventArgs) Handles mnuStartSync.Click

        startST()
        SetIcons()

    End Sub

    Private Sub Mnu_StopSync(sender As Object, e As EventArgs) Handles mnuStopSync.Click

        KillSyncThing()
        SetIcons()

    End Sub

    Private Sub Mnu_Reset(sender As Object, e As EventArgs) Handles mnuReset.Click

        ' ResetBox asks for confirmation itself, so the menu item fires it directly.
        ResetBox()

    End Sub

    Private Sub Mnu_CleanIndexes(sender As Object, e As EventArgs) Handles mnuCleanIndexes.Click

        DeleteIndexes()

    End Sub

#End Region


    ''' <summary>
    ''' Clicking the address opens the forum through the Help menu item.
    ''' </summary>
    Private Sub RichTextBox1_MouseClick(sender As Object, e As EventArgs) Handles RichTextBox1.MouseClick
        mnuHelp.PerformClick()
    End Sub

    ''' <summary>
    ''' Persists only after loading has finished. LoadConfig sets Checked while IsLoading is still
    ''' True, and that fires this handler without saving.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox3.CheckedChanged
        If Not IsLoading = True Then SaveParameters()
    End Sub

    ''' <summary>
    ''' Saving also updates the Run registry entry through SaveParameters.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If Not IsLoading = True Then SaveParameters()
    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        If Not IsLoading = True Then SaveParameters()
    End Sub

    Private Sub PopupForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close is turned into hide-to-tray. Closes from Application.Exit or a Windows
        ' shutdown go through, so Quitter remains the way out.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Visible = False
            Tray.Visible = True
            SetIcons()
            balloonPop(3000, "BrasaNex fonctionne toujours." & vbCrLf & _
                       "Pour quitter le BrasaNex et stopper la synchro : " & vbCrLf & _
                       "cliquez sur ""Quitter"" dans ce menu", "Info")
        End If
    End Sub

    ''' <summary>
    ''' Makes the tray icon visible, fills the balloon text, title and icon, and leaves display and
    ''' timing to NotifyIconHelper. It has no declared type and returns True in every case.
    ''' </summary>
    Private Function balloonPop(ByVal timeout As Integer, ByVal text As String, ByVal title As String)
        Tray.Visible = True
        Tray.BalloonTipText = text
        Tray.BalloonTipTitle = title
        Tray.BalloonTipIcon = ToolTipIcon.Info
        NotifyIconHelper.ShowBalloonPop(timeout, Tray)
        Return True
    End Function

    ''' <summary>
    ''' Scans the direct children of the root configuration element for folder elements whose id
    ''' equals REPO, and returns that folder's path with the executable name appended. If several
    ''' match, the last one wins. A folder without an id or path attribute throws, and the catch
    ''' returns whatever was found before that point, possibly empty.
    ''' </summary>
    Public Function GetHFSBOXPATH(XMLFullPath As String) As String
        Dim EXE As String = ""
        Try

            Dim xmlnode As XmlNode
            Dim xmlnodelist As XmlNodeList
            Dim xmldoc As New XmlDocument()
            xmldoc.Load(XMLFullPath)

            xmlnodelist = xmldoc.SelectNodes("/configuration")

            For Each xmlnode In xmlnodelist
                For Each xn As XmlNode In xmlnode.ChildNodes
                    If xn.Name = "folder" Then
                        If xn.Attributes.GetNamedItem("id").Value = REPO Then
                            Dim BOXPATH As String = xn.Attributes.GetNamedItem("path").Value
                            EXE = BOXPATH & "\HyperSpin.exe"
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
        Return EXE
    End Function

    ''' <summary>
    ''' Looks for gui/address among the root's children and prefixes it with the http scheme. If it
    ''' is absent or the file cannot be read, the default is kept. The apikey element is only
    ''' logged, and Label3 shows ModSyncThing.APIKEY or a prompt when that is empty.
    ''' </summary>
    Public Function GetSTURL(XMLFullPath As String) As String
        Dim Result As String = "http://127.0.0.1:8080"
        Try

            Dim xmlnode As XmlNode
            Dim xmlnodelist As XmlNodeList
            Dim xmldoc As New XmlDocument()
            xmldoc.Load(XMLFullPath)

            xmlnodelist = xmldoc.SelectNodes("/configuration")

            For Each xmlnode In xmlnodelist
                For Each xn As XmlNode In xmlnode.ChildNodes
                    Console.WriteLine("Looping in " & xn.Name)
                    If xn.Name = "gui" Then
                        For Each xx As XmlNode In xn.ChildNodes
                            Console.WriteLine("   - Looping in " & xx.Name)
                            If xx.Name = "address" Then
                                Result = "http://" & xx.InnerText
                                Console.WriteLine("Found address : " & xx.InnerText)
                            End If
                            If xx.Name = "apikey" Then
                                Console.WriteLine("Found apikey")
                            End If
                        Next
                    End If
                Next
            Next
        Catch ex As Exception
            Console.WriteLine("Error in GetSTURL func : " & ex.Message)
        End Try
        If ModSyncThing.APIKEY = "" Then
            Label3.Text = "Générez une APIKEY dans l'intrface Web"
        Else
            Label3.Text = ModSyncThing.APIKEY
        End If
        Return Result
    End Function


    ''' <summary>
    ''' Refreshes STStarted through CheckST. When syncthing is running, it fetches the REST model
    ''' for REPO and reads needFiles and state by splitting the body on commas and colons rather
    ''' than parsing JSON.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        CheckST()

        Dim sr As IO.StreamReader
        Dim webReq As Net.HttpWebRequest
        Dim webResp As Net.HttpWebResponse
        Dim NeedFiles As Integer
        If STStarted = True Then
            webResp = Nothing
            Dim myarray As String
            Try 'Creates the requests 
                webReq = DirectCast(System.Net.WebRequest.Create(STWeb & "/rest/model?folder=" & REPO), System.Net.HttpWebRequest)
                'Gets a response from the server 
                webResp = DirectCast(webReq.GetResponse(), System.Net.HttpWebResponse)
                'Sets up a stream object to read the returned data 
                sr = New System.IO.StreamReader(webResp.GetResponseStream())
                'Reads the data 
                Dim myresult As String
                myresult = sr.ReadToEnd()
                Console.WriteLine(myresult)

                ' Works only for flat fields. For example, the piece "needFiles":12 splits on the
                ' colon into the key and 12. NeedFiles is a local starting at 0 on each tick, so
                ' the idle and syncing texts use the count only if needFiles comes before state in
                ' the body.
                For Each myarray In myresult.Split(",")

                    If myarray.Contains("""needFiles""") Then
                        NeedFiles = myarray.Split(":").GetValue(1)
                        Console.WriteLine("NeedFiles --> " + NeedFiles.ToString)
                    End If
                    If myarray.Contains("""state""") Then
                        ' Quotes are stripped from the value, so "state":"idle" yields idle.
                        TSState = myarray.Split(":").GetValue(1).ToString.Replace("""", "")
                        Console.WriteLine("State --> " + TSState)
                        ' When the state is idle, the text depends on whether the package
                        ' executable exists. If it is missing, including when NORVONIXPath is
                        ' empty, the text is "activation en attente". Otherwise it shows the
                        ' pending file count, or "à jour !" when nothing is pending. Any state
                        ' other than idle or syncing is shown as received.
                        If TSState = "idle" Then
                            Console.WriteLine(NORVONIXPath)
                            If File.Exists(NORVONIXPath) Then
                                Console.WriteLine("NorvoNix exists")
                                If NeedFiles > 0 Then
                                    Console.WriteLine("Synchro en cours")
                                    TSState = "Synchro de " + NeedFiles.ToString + " fichiers "
                                Else
                                    Console.WriteLine("A jour")
                                    TSState = "à jour !"
                                End If
                            Else
                                Console.WriteLine("Activation en attente")
                                TSState = "activation en attente"
                            End If
                        Else
                            ' A syncing state with zero pending files keeps the raw word syncing.
                            If TSState = "syncing" Then
                                If NeedFiles > 0 Then
                                    TSState = "Synchro " + NeedFiles.ToString + " fichiers"
                                End If

                            End If
                        End If
                    End If
                Next




            Catch ex As System.Exception
                ' On a request or conversion error, TSState keeps whatever it held before the
                ' failure, possibly a raw state already written this tick.
                Console.WriteLine(ex.Message)
            End Try
            ' Clean up 
            If Not webResp Is Nothing Then
                ' Closing the response releases the connection. The reader is not closed
                ' separately.
                webResp.Close()
            End If
            webReq = Nothing
            webResp = Nothing
            sr = Nothing
        End If


        Console.WriteLine("TSSTate = " + TSState & vbCrLf & "Set Icons")
        ' Runs on every tick, started or not, so the UI follows state changes made outside this
        ' window.
        SetIcons()

    End Sub


    ''' <summary>
    ''' Counts processes named syncthing and ignores enumeration errors. STStarted is set from the
    ''' count test below, which overrides any value set by startST or KillSyncThing.
    ''' </summary>
    Private Sub CheckST()
        Dim count As Integer = 0
        Dim thisProc As Process
        Try
            For Each thisProc In Process.GetProcessesByName("syncthing")
                count += 1
            Next
        Catch ex As Exception

        End Try

        If count > 1 Then
            STStarted = True

        Else
            STStarted = False
        End If
    End Sub

    Private Sub PopupForm_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' For positions 0 to 8, a key equal to keyorder(index) marks that position and advances.
        ' At position 9, a matching key plays the sound. Any other key resets index and every
        ' flag. For example, Up, Up, Down brings index to 3, and a Left next resets it to 0.
        If index < 9 And sequence(index) = False And e.KeyCode = keyorder(index) Then
            sequence(index) = True
            index = index + 1
        ElseIf index = 9 And e.KeyCode = keyorder(index) Then
            PlaySound()
        Else
            index = 0
            For j As Integer = 0 To sequence.Length - 1
                sequence(j) = False
            Next
        End If

    End Sub


    Private Sub PlaySound()


        ' Background mode returns at once, so the key handler is not blocked while the sound
        ' plays.
        My.Computer.Audio.Play(My.Resources.CN, AudioPlayMode.Background)


    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

        ' Clicking the picture runs the same confirmed reset as the menu entry.
        ResetBox()

    End Sub

    ''' <summary>
    ''' After confirmation, this stops syncthing, waits until no syncthing process is listed,
    ''' deletes the index folder and then the parent directory of NORVONIXPath, and waits for each
    ''' to disappear. Syncthing is restarted only if none of these steps threw.
    ''' </summary>
    Private Sub ResetBox()
        Dim HadError As Boolean = False

        If MsgBox("ATTENTION !" & vbCrLf & "Tous vos fichiers seront supprimés et la NorvoNix sera re-téléchargée !" & vbCrLf & "Voulez-vous continuer ?", MsgBoxStyle.OkCancel, "RESET") = MsgBoxResult.Ok Then

            KillSyncThing()

            ' This loop ends only when the process list is empty. DoEvents keeps the window
            ' responsive while waiting.
            While Process.GetProcessesByName("syncthing").Length > 0
                Application.DoEvents()
            End While

            Try

                ' The index folder is deleted first. If it is missing, Delete throws, and the
                ' package folder is left untouched.
                IO.Directory.Delete(SyncThingConfigFolder & "\index", True)
                While IO.Directory.Exists(SyncThingConfigFolder & "\index") = True
                    Application.DoEvents()
                End While

                ' This deletes the whole folder that contains the package executable. An empty
                ' NORVONIXPath makes GetParent throw, which lands in the error message without a
                ' restart.
                IO.Directory.Delete(IO.Directory.GetParent(NORVONIXPath).ToString, True)

                While IO.Directory.Exists(IO.Directory.GetParent(NORVONIXPath).ToString) = True
                    Application.DoEvents()
                End While
            Catch ex As Exception
                MsgBox("L'opération n'a pas pu aboutir, merci de stopper la synchro manuellement", MsgBoxStyle.Information, "Erreur")
                HadError = True
            Finally
                ' Refreshes the UI in both outcomes, since KillSyncThing has already marked the
                ' process as stopped.
                SetIcons()
            End Try

            If HadError = False Then
                MsgBox("Voilà c'est fait, merci d'être patient maintenant, ça va recommencer ;)", MsgBoxStyle.Information, "...")
                startST()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same sequence as ResetBox but removes only the index folder, so syncthing rebuilds its index
    ''' without downloading the files again.
    ''' </summary>
    Private Sub DeleteIndexes()
        Dim HadError As Boolean = False

        If MsgBox("INFO !" & vbCrLf & "La NorvoNix sera ré-indexée, cela prendra plus ou moins de temps selon votre config." & vbCrLf & "Voulez-vous continuer ?", MsgBoxStyle.OkCancel, "RESET") = MsgBoxResult.Ok Then

            KillSyncThing()

            While Process.GetProcessesByName("syncthing").Length > 0
                Application.DoEvents()
            End While

            Try

                ' A missing index folder throws here, which shows the error message and skips the
                ' restart.
                IO.Directory.Delete(SyncThingConfigFolder & "\index", True)
                While IO.Directory.Exists(SyncThingConfigFolder & "\index") = True
                    Application.DoEvents()
                End While

            Catch ex As Exception
                MsgBox("L'opération n'a pas pu aboutir, merci de stopper la synchro manuellement - et de recommencer l'opération", MsgBoxStyle.Information, "Erreur")
                HadError = True
            Finally
                SetIcons()
            End Try

            If HadError = False Then
                MsgBox("Voilà c'est fait, merci d'être patient maintenant, ça va recommencer ;)", MsgBoxStyle.Information, "...")
                startST()
            End If

        End If

    End Sub


    Private Sub PictureBox1_GotFocus(sender As Object, e As EventArgs) Handles PictureBox1.GotFocus
        ' GotFocus, hover and move all show the highlighted reset image. Only MouseLeave restores
        ' the normal one.
        PictureBox1.Image = My.Resources.Resources.ResetOver
    End Sub

    Private Sub PictureBox1_MouseHover(sender As Object, e As EventArgs) Handles PictureBox1.MouseHover
        PictureBox1.Image = My.Resources.Resources.ResetOver
    End Sub

    Private Sub PictureBox1_MouseLeave(sender As Object, e As EventArgs) Handles PictureBox1.MouseLeave
        PictureBox1.Image = My.Resources.Resources.Reset
    End Sub

    Private Sub PictureBox1_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseMove
        PictureBox1.Image = My.Resources.Resources.ResetOver
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click

    End Sub
End Class
