''' <summary>
''' Runs the tests' UI work on one thread, where the program's default frmMain lives beside an
''' in-process stand-in frame, and closes the message boxes the program shows, keeping their texts.
''' </summary>
Friend Module Harness
    ''' <summary>
    ''' Actions run one at a time, in the order added, on the thread that OnUi starts.
    ''' </summary>
    Private ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    ''' <summary>
    ''' Created lazily under a lock on Work, so tests that start together share one thread.
    ''' </summary>
    Private UiThread As Thread
    Public Frame As FrameStub.FrameStub
    ''' <summary>
    ''' Cleared at the start of every OnUi body. CloseMessageBoxes appends the text of each box it
    ''' closes, in the order closed.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    Public DialogAnswer As DialogResult = DialogResult.OK
    ''' <summary>What a test does with the next other modal form while it is open; the form is closed after it.</summary>
    Public OnDialog As Action(Of Form)
    ''' <summary>
    ''' Set by ActOnDialog inside a timer tick, where a throw cannot reach the test. OnUi rethrows
    ''' it after the body, so the test still fails.
    ''' </summary>
    Private DialogFailure As ExceptionDispatchInfo

    Public ReadOnly Property Folder As String
        Get
            Return My.Application.Info.DirectoryPath
        End Get
    End Property

    ''' <summary>
    ''' Each call queues the body on the single STA thread and blocks on done until it has run. Any
    ''' exception from the body, or one stored from a dialog action, is captured and rethrown on the
    ''' caller's thread with its original stack trace.
    ''' </summary>
    Public Sub OnUi(body As Action)
        SyncLock Work
            If UiThread Is Nothing Then
                UiThread = New Thread(Sub()
                                          ' GetConsumingEnumerable waits for more work and ends
                                          ' only if Work is completed, which nothing here does.
                                          For Each a In Work.GetConsumingEnumerable()
                                              a()
                                          Next
                                      End Sub)
                ' STA is needed for WinForms and the system file dialog. As a background thread,
                ' it does not keep the test process alive.
                UiThread.SetApartmentState(ApartmentState.STA)
                UiThread.IsBackground = True
                UiThread.Start()
            End If
        End SyncLock
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim done As New ManualResetEventSlim
        Work.Add(Sub()
                     Try
                         ' Shared state is reset for each body. The form and Frame persist across
                         ' tests, but messages, answers and dialog actions do not.
                         Messages.Clear()
                         DialogAnswer = DialogResult.OK
                         OnDialog = Nothing
                         DialogFailure = Nothing
                         body()
                         If DialogFailure IsNot Nothing Then DialogFailure.Throw()
                     Catch ex As Exception
                         failure = ExceptionDispatchInfo.Capture(ex)
                     End Try
                     ' Set after the Catch, so the waiting caller is released even when the body
                     ' fails.
                     done.Set()
                 End Sub)
        done.Wait()
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>The program's main form, loaded once with two frames: Frame 1 is the stand-in, Frame 2 answers nothing.</summary>
    Public Function Browser() As frmMain
        If Frame Is Nothing Then
            ' Done only on the first call. The ini file is written before the form is shown, so
            ' its first load finds these two frames. Frame 2 gets a freshly probed port that
            ' nothing listens on.
            Frame = New FrameStub.FrameStub(FreePort(), IO.Path.Combine(Folder, "Mibs", "FENROVIO-MIB.my"))
            IO.File.WriteAllText(IO.Path.Combine(Folder, "IRTsnmp.ini"),
                                 "127.0.0.1,Frame 1,0@public," & Frame.Port & ",127.0.0.1,Frame 2,0@public," & FreePort() & ",")
            ' WinForms timers tick on this thread during DoEvents and inside modal loops, so they
            ' still fire while a PerformClick is blocked in a dialog.
            For Each handler In New EventHandler() {AddressOf CloseMessageBoxes, AddressOf ActOnDialog}
                Dim closer As New Windows.Forms.Timer With {.Interval = 50}
                AddHandler closer.Tick, handler
                closer.Start()
            Next
            PrjBrowseW.My.MyProject.Forms.frmMain.Show()
            ' Half a second of message processing lets the form finish loading before it is used.
            Pump(0.5)
        End If
        Return PrjBrowseW.My.MyProject.Forms.frmMain
    End Function

    Private Function FreePort() As Integer
        ' Binding port 0 makes the OS pick an unused loopback port. The socket is closed on
        ' return, so the port is only probed, not held.
        Using probe As New Net.Sockets.UdpClient(New Net.IPEndPoint(Net.IPAddress.Loopback, 0))
            Return CType(probe.Client.LocalEndPoint, Net.IPEndPoint).Port
        End Using
    End Function

    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        ' Copied first, because closing a form changes OpenForms during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            ' Matched by type name and read through a private field by reflection, since the
            ' message box form is not a public type.
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                ' This result is what the program's message box call returns.
                f.DialogResult = DialogAnswer
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>On its own timer, so that a message box shown inside the test's action is still closed.</summary>
    Private Sub ActOnDialog(sender As Object, e As EventArgs)
        Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Modal AndAlso x.Visible AndAlso x.GetType().Name <> "MessageBoxForm")
        ' With no form or no action, nothing happens; a later tick tries again.
        If f Is Nothing OrElse OnDialog Is Nothing Then Return
        Dim act = OnDialog
        ' Cleared before running, so a tick that fires while act pumps messages cannot run it
        ' twice.
        OnDialog = Nothing
        Try
            act(f)
        Catch ex As Exception
            DialogFailure = ExceptionDispatchInfo.Capture(ex)
        Finally
            ' Closed only when act did not already end the dialog by setting a result.
            If f.DialogResult = DialogResult.None Then f.Close()
        End Try
    End Sub

    Public Sub Pump(seconds As Double)
        Dim until = DateTime.Now.AddSeconds(seconds)
        While DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(5)
        End While
    End Sub

    Public Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Double = 10)
        Dim until = DateTime.Now.AddSeconds(seconds)
        While Not condition()
            ' The condition is checked before each pass, so one already true returns without
            ' pumping.
            If DateTime.Now > until Then Throw New TimeoutException("the program did not get there in " & seconds & " s")
            Application.DoEvents()
            Thread.Sleep(5)
        End While
    End Sub

    Public Function Mib(name As String) As Integer
        ' Gives -1 when no entry has that name.
        Return Array.FindIndex(MibData, Function(m) m.mtsName = name)
    End Function

    Public Function Node(f As frmMain, text As String) As TreeNode
        ' Depth-first and prefix-based: the first match in tree order wins. First throws when
        ' nothing matches.
        Return AllNodes(f.Tree1.Nodes).First(Function(n) n.Text.StartsWith(text))
    End Function

    Public Function AllNodes(nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        ' Pre-order and lazily evaluated, so it reflects the tree at the time of enumeration.
        Return nodes.Cast(Of TreeNode).SelectMany(Function(n) {n}.Concat(AllNodes(n.Nodes)))
    End Function

    ''' <summary>A left click on a node, as the tree raises it, then the walk it starts until it ends.</summary>
    Public Sub ClickNode(f As frmMain, n As TreeNode, Optional button As MouseButtons = MouseButtons.Left)
        n.EnsureVisible()
        RaiseMouse(f, "OnNodeMouseClick", n, button, n.Bounds.X + 2)
        ' The tests treat Timer1 stopping as the end of the walk the click started.
        WaitFor(Function() Not f.Timer1.Enabled)
    End Sub

    Public Function Slot1(f As frmMain) As TreeNode
        ClickNode(f, f.Tree1.Nodes(0))
        ' The trailing space keeps "Slot 10" and the like from matching.
        Dim slot = Node(f, "Slot 1 ")
        ClickNode(f, slot)
        Return slot
    End Function

    ''' <summary>A double click on the node, then the text typed into the entry box and Enter.</summary>
    Public Sub SetValue(f As frmMain, n As TreeNode, text As String, Optional x As Integer = -1)
        RaiseMouse(f, "OnNodeMouseDoubleClick", n, MouseButtons.Left, If(x < 0, n.Bounds.X + 2, x))
        Assert.True(f.txtDataEntry.Visible)
        f.txtDataEntry.Text = text
        ' Enter is delivered through the protected OnKeyDown, which is reached by reflection.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.txtDataEntry, {New KeyEventArgs(Keys.Enter)})
        WaitFor(Function() Not f.Timer1.Enabled AndAlso Not f.txtDataEntry.ReadOnly)
    End Sub

    Public Sub RaiseMouse(f As frmMain, method As String, n As TreeNode, button As MouseButtons, x As Integer)
        n.EnsureVisible()
        f.Tree1.SelectedNode = n
        ' The click count is 1 for OnNodeMouseClick and 2 otherwise. The point lies 2 px inside
        ' the node's top-left corner.
        GetType(TreeView).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(f.Tree1, {New TreeNodeMouseClickEventArgs(n, button, If(method = "OnNodeMouseClick", 1, 2), x, n.Bounds.Y + 2)})
    End Sub
End Module
