''' <summary>
''' Helpers for the tests that run the installed service (stubs/install): they wait while the
''' window's messages are handled, answer message boxes, and stop a service left running.
''' </summary>
Public MustInherit Class ServiceTest
    Implements IDisposable

    ''' <summary>
    ''' The service runs as a monitor process plus the serving copy it starts, so a running service
    ''' counts 2.
    ''' </summary>
    Protected Shared Function Running() As Integer
        Return Process.GetProcessesByName("syncthing").Length
    End Function

    ''' <summary>
    ''' Any WebException gives Nothing, whether nothing listens or the folder id is unknown (404). A
    ''' non-Nothing answer therefore means the serving copy is listening and knows the NorvoNix
    ''' folder.
    ''' </summary>
    Protected Shared Function Model() As String
        Try
            Return New Net.WebClient().DownloadString("http://127.0.0.1:8080/rest/model?folder=NorvoNix")
        Catch ex As Net.WebException
            Return Nothing
        End Try
    End Function

    Protected Shared Sub WaitFor(ByVal Condition As Func(Of Boolean))
        Dim Deadline As Date = Now.AddSeconds(20)
        While Not Condition()
            If Now > Deadline Then Throw New TimeoutException()
            ' Pumping messages keeps the form's timers and handlers running on this thread while
            ' the test waits; the condition is polled every 100 ms for up to 20 s.
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        End While
    End Sub

    Protected Shared Sub WaitForService()
        WaitFor(Function() Running() = 2 And Model() IsNot Nothing)
    End Sub

    ''' <summary>
    ''' Runs Job, answering OK to each message box that it opens; gives their captions.
    ''' </summary>
    Protected Shared Function Answering(ByVal Job As Action) As List(Of String)
        Dim Captions As New List(Of String)
        ' A Windows Forms timer ticks through the message loop, so it still fires while Job sits
        ' in a modal box's own loop; setting DialogResult then closes that box.
        Dim Answerer As New Timer With {.Interval = 300}
        AddHandler Answerer.Tick, Sub()
                                      For Each Box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                          If Box.Modal Then
                                              Captions.Add(Box.Text)
                                              Box.DialogResult = DialogResult.OK
                                          End If
                                      Next
                                  End Sub
        Answerer.Start()
        Job()
        Answerer.Dispose()
        Return Captions
    End Function

    Protected Shared Function MenuItem(ByVal Form As PopupForm, ByVal ParamArray Path() As String) As ToolStripMenuItem
        Dim Items As ToolStripItemCollection = Form.MainMenu.Items
        Dim Item As ToolStripMenuItem = Nothing
        For Each Text As String In Path
            ' Single throws when no item, or more than one, at a level has exactly that text; an
            ' empty Path gives Nothing.
            Item = Items.OfType(Of ToolStripMenuItem)().Single(Function(I) I.Text = Text)
            Items = Item.DropDownItems
        Next
        Return Item
    End Function

    Protected Shared Sub EndService()
        For Each Service As Process In Process.GetProcessesByName("syncthing")
            Service.Kill()
        Next
        WaitFor(Function() Running() = 0)
    End Sub

    ''' <summary>
    ''' xUnit disposes the test class after each test, so no service process is left for the next
    ''' one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        EndService()
    End Sub
End Class
