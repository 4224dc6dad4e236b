Public Class TrapTests
    Private Shared Sub TrapsOn(f As frmMain)
        ' The first item toggles traps, so it is clicked only while the list is hidden. A test
        ' that left them on is not turned off.
        If Not f.lvwTrapsView.Visible Then f.mnuTraps.DropDownItems(0).PerformClick()
        f.mnuTrapsConfirm()
    End Sub

    ''' <summary>Sets fmxName of slot 1 from the tree; the stand-in then sends its trap.</summary>
    Private Shared Sub SetName(f As frmMain, name As String)
        SetValue(f, AllNodes(Slot1(f).Nodes).First(Function(n) n.Text.StartsWith("fmxName")), name)
    End Sub

    ''' <summary>The stand-in's next trap, caught on a port of the test's own instead of 162.</summary>
    Private Shared Function CaughtTrap(f As frmMain) As Byte()
        Using catcher As New Net.Sockets.UdpClient(New Net.IPEndPoint(Net.IPAddress.Loopback, 0))
            ' Finally puts 162 back even if the set or the receive fails, so later tests get their
            ' traps at the program.
            Frame.TrapPort = CType(catcher.Client.LocalEndPoint, Net.IPEndPoint).Port
            Try
                SetName(f, "caught")
                ' Blocks until one datagram arrives.
                Return catcher.Receive(New Net.IPEndPoint(0, 0))
            Finally
                Frame.TrapPort = 162
            End Try
        End Using
    End Function

    Private Shared Sub SendToTrapPort(trap As Byte())
        Using sender As New Net.Sockets.UdpClient()
            sender.Send(trap, trap.Length, "127.0.0.1", 162)
        End Using
    End Sub

    <Fact>
    Public Sub ATrapOfTheFrameIsListedAndTrapsTurnOff()
        OnUi(Sub()
                 Dim f = Browser()
                 TrapsOn(f)
                 Assert.True(f.lvwTrapsView.Visible)
                 ' Entry 8 is expected to grow by exactly one with this trap.
                 Dim traps = f.iStats(8)
                 SetName(f, "studio C")
                 WaitFor(Function() f.lvwTrapsView.Items.Count = 1)
                 Dim row = f.lvwTrapsView.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray()
                 Assert.Equal(DateTime.Now.ToString("dd/MM/yyyy"), row(0).Substring(0, 10))
                 Assert.Equal({"Frame 1", "1", "fmxChange", "fmx4100", "fmx4100-1", "1"}, row.Skip(1).Take(6).ToArray())
                 Assert.Equal(traps + 1UI, f.iStats(8))
                 f.mnuTraps.DropDownItems(0).PerformClick()
                 Assert.False(f.lvwTrapsView.Visible)
                 Assert.Equal("Turn Traps On", f.mnuTraps.DropDownItems(0).Text)
                 ' Binding 162 succeeds only if turning traps off released the program's socket;
                 ' otherwise this throws and the test fails.
                 Using again As New Net.Sockets.UdpClient(162)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub UnknownCommunitiesAndMalformedTrapsAreDropped()
        OnUi(Sub()
                 Dim f = Browser()
                 Dim trap = CaughtTrap(f)
                 TrapsOn(f)
                 Dim stranger = CType(trap.Clone(), Byte())
                 ' Changes the byte after the first "@", inside the community 0@public, so the
                 ' community no longer matches.
                 stranger(Array.IndexOf(trap, CByte(Asc("@"))) + 1) = CByte(Asc("q"))
                 SendToTrapPort(stranger)
                 ' The same trap with its last 12 bytes cut off.
                 SendToTrapPort(trap.Take(trap.Length - 12).ToArray())
                 SendToTrapPort(trap)
                 WaitFor(Function() f.lvwTrapsView.Items.Count > 0)
                 ' The extra pump gives any late row from the two bad traps time to show before
                 ' the count is checked.
                 Pump(0.3)
                 Assert.Equal(1, f.lvwTrapsView.Items.Count)
                 Assert.Equal("caught", f.lvwTrapsView.Items(0).SubItems(7).Text.Split(","c)(1))
             End Sub)
    End Sub

    <Fact>
    Public Sub TrapDetailsAcknowledgeAndDelete()
        OnUi(Sub()
                 Dim f = Browser()
                 TrapsOn(f)
                 For Each name In {"one", "two", "three"}
                     SetName(f, name)
                     ' Waiting for each name keeps the rows in the order one, two, three.
                     WaitFor(Function() f.lvwTrapsView.Items.Count > 0 AndAlso f.lvwTrapsView.Items(f.lvwTrapsView.Items.Count - 1).SubItems(7).Text.Contains(name))
                 Next
                 ' A mouse up on column 3 of the second row ("two") fills cmsTrapDetails with that
                 ' trap's variables.
                 Dim cell = f.lvwTrapsView.Items(1).SubItems(3).Bounds
                 GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance) _
                     .Invoke(f.lvwTrapsView, {New MouseEventArgs(MouseButtons.Left, 1, cell.X + 2, cell.Y + 2, 0)})
                 Assert.Equal({"fmxName : two"}, f.cmsTrapDetails.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray())
                 f.cmsTrapDetails.Close()
                 f.lvwTrapsView.Items(0).Checked = True
                 f.lvwTrapsView.Items(1).Checked = True
                 Assert.Equal(Drawing.Color.Black, f.lvwTrapsView.Items(0).ForeColor)
                 ' Deletes the two checked rows, leaving only "three".
                 f.mnuTraps.DropDownItems(2).PerformClick()
                 Assert.Equal(1, f.lvwTrapsView.Items.Count)
                 Assert.Contains("three", f.lvwTrapsView.Items(0).SubItems(7).Text)
                 Assert.Equal("1", f.lvwTrapsView.Items(0).SubItems(6).Text)
                 CType(f.mnuTraps.DropDownItems(3), ToolStripMenuItem).DropDownItems(0).PerformClick()
                 Assert.Equal(0, f.lvwTrapsView.Items.Count)
             End Sub)
    End Sub

    <Fact>
    Public Sub TrapTypesListingSortsByTheClickedHeading()
        OnUi(Sub()
                 Dim f = Browser()
                 Dim names As String() = Nothing, numbers As New List(Of String)
                 OnDialog = Sub(d)
                                Dim list = CType(d, frmShowTrapDetails).lvwTraps
                                names = list.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text & " " & i.SubItems(3).Text).ToArray()
                                ' The numbers 10 and 9 make a text sort detectable. A text sort
                                ' would give "1 10 2 9", while the expected numeric order is "10 9
                                ' 2 1" on the first click and "1 2 9 10" on the second.
                                list.Items.Add(New ListViewItem({"3", "fmx4100", "10", "x", "", ""}))
                                list.Items.Add(New ListViewItem({"4", "fmx4100", "9", "y", "", ""}))
                                Dim click = GetType(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                                For Each times In {1, 2}
                                    click.Invoke(list, {New ColumnClickEventArgs(2)})
                                    numbers.Add(String.Join(" ", list.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text)))
                                Next
                            End Sub
                 f.mnuTraps.DropDownItems(4).PerformClick()
                 Assert.Equal({"fenrovioPSU psuChange", "fmx4100 fmxChange"}, names)
                 Assert.Equal({"10 9 2 1", "1 2 9 10"}, numbers.ToArray())
             End Sub)
    End Sub
End Class
