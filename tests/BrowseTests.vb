''' <summary>
''' UI tests that drive the browser form against the SNMP frame listening on loopback. Each test
''' runs its body through OnUi and gets the form from Browser. It then acts on tree nodes by clicks,
''' by mouse events raised by name, or by menu items. Finally it checks node text, the values the
''' frame holds (Frame.ValueText), the messages shown and the iStats counters. Most counter checks
''' compare a rise over values read before the action, so earlier traffic does not matter. Tests
''' that change MIB data (mtsEnum, mtsAccess, mtiSyntax) put it back in a Finally block.
''' </summary>
Public Class BrowseTests
    <Fact>
    Public Sub ClickOnAFrameWalksItsControllerToTheEnd()
        OnUi(Sub()
                 Dim f = Browser()
                 ' Read before the walk: the walk of slot 0 ends when a GETNEXT past the frame's
                 ' last object gets error status 2 (noSuchName), so this counter must rise by
                 ' exactly one.
                 Dim noSuchName = f.iStats(1)
                 ClickNode(f, f.Tree1.Nodes(0))
                 Assert.StartsWith("sysDescr", f.Tree1.Nodes(0).Nodes(0).Text)
                 ' The frame builds sysDescr as "FENROVIO " plus the product name plus " in slot "
                 ' plus the slot number, so slot 0, whose product is fenrovioPSU, reads "FENROVIO
                 ' fenrovioPSU in slot 0".
                 Assert.Contains(": FENROVIO fenrovioPSU", f.Tree1.Nodes(0).Nodes(0).Text)
                 ' The frame gives the module product to slots 1 and 3 only and noAgent to the
                 ' rest, so slot 3 shows as fmx4100 and slot 12 as noAgent, each in its own
                 ' colour.
                 Assert.Equal(Drawing.Color.Red, Node(f, "Slot 3  :  fmx4100").ForeColor)
                 Assert.Equal(Drawing.Color.Black, Node(f, "Slot 12  :  noAgent").ForeColor)
                 Assert.False(AllNodes(f.Tree1.Nodes).Any(Function(n) n.Text.StartsWith("slotNumber")))
                 ' The frame starts with no module in update mode and reports that as "off (14)";
                 ' the updatePort object holds the port of its update responder socket.
                 Assert.EndsWith(": off (14)", Node(f, "updateMode").Text)
                 Assert.EndsWith(": " & Frame.UpdatePort, Node(f, "updatePort").Text)
                 Assert.False(f.mnuUpdate.Enabled)
                 Assert.Equal(noSuchName + 1UI, f.iStats(1))
             End Sub)
    End Sub

    <Fact>
    Public Sub ClickOnASlotWalksItsModule()
        OnUi(Sub()
                 Dim f = Browser()
                 Dim slot = Slot1(f)
                 ' The frame reads the first character of the community as a hex digit and answers
                 ' for that slot, so the browser must address slot 1 as "1@public".
                 Assert.Equal("1@public", f.txtRxCommunity.Text)
                 Assert.Contains(": FENROVIO fmx4100 in slot 1", slot.Nodes(0).Text)
                 Assert.EndsWith(": fmx4100", AllNodes(slot.Nodes).First(Function(n) n.Text.StartsWith("sysObjectID")).Text)
                 Dim product = AllNodes(slot.Nodes).First(Function(n) n.Text = "fmx4100")
                 Assert.Contains(": off", AllNodes(product.Nodes).First(Function(n) n.Text.StartsWith("fmxMode")).Text)
                 ' On the frame, IpAddress objects start at 127.0.0.1.
                 Assert.Contains(": 127.0.0.1", AllNodes(product.Nodes).First(Function(n) n.Text.StartsWith("fmxManager")).Text)
                 Dim labels = AllNodes(product.Nodes).First(Function(n) n.Text.StartsWith("fmxChannelLabel")).Text
                 ' A table column shows as one node: its name, then one value per row, split by
                 ' colons. The frame gives a DisplayString column "ch" plus the row number. It
                 ' makes as many rows as the upper bound of the range of the entry's first column,
                 ' four here.
                 Assert.Equal({"fmxChannelLabel", "ch1", "ch2", "ch3", "ch4"}, labels.Split(":"c).Select(Function(s) s.Trim()).ToArray())
             End Sub)
    End Sub

    <Fact>
    Public Sub RightClickDescribesTheObject()
        OnUi(Sub()
                 Dim f = Browser()
                 Dim gain = AllNodes(Slot1(f).Nodes).First(Function(n) n.Text.StartsWith("fmxGain"))
                 RaiseMouse(f, "OnNodeMouseClick", gain, MouseButtons.Right, gain.Bounds.X + 2)
                 Assert.True(f.txtInfo.Visible)
                 Assert.Equal("fmxGain :" & vbCrLf & "The gain of the module in dB.", f.txtInfo.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub DoubleClickSetsEachSyntaxAndTheNodeShowsIt()
        OnUi(Sub()
                 Dim f = Browser()
                 Dim slot = Slot1(f)
                 Dim find = Function(name As String) AllNodes(slot.Nodes).First(Function(n) n.Text.StartsWith(name))
                 SetValue(f, find("fmxGain"), "-7")
                 ' The frame keeps INTEGER values as two's complement. -7 is stored as the single
                 ' byte F9, because the leading FF bytes are trimmed. ValueText starts from -1
                 ' since F9 is at least 0x80, and (-1 << 8) Or F9 gives -7 again.
                 Assert.Equal("-7", Frame.ValueText(1, "fmxGain", 0))
                 Assert.EndsWith(": -7", find("fmxGain").Text)
                 SetValue(f, find("fmxName"), "studio B")
                 Assert.Equal("studio B", Frame.ValueText(1, "fmxName", 0))
                 Assert.EndsWith(": studio B", find("fmxName").Text)
                 SetValue(f, find("fmxKey"), "1 2 250")
                 Assert.EndsWith(": 1 2 250", find("fmxKey").Text)
                 SetValue(f, find("fmxManager"), "127.0.0.9")
                 ' ValueText joins the four IpAddress bytes with dots, so this checks the bytes
                 ' the frame received.
                 Assert.Equal("127.0.0.9", Frame.ValueText(1, "fmxManager", 0))
                 SetValue(f, find("fmxHardware"), "00A0F1")
                 ' PhysAddress is kept as an octet string and ValueText reads its bytes as ASCII,
                 ' so the frame must hold the six characters typed.
                 Assert.Equal("00A0F1", Frame.ValueText(1, "fmxHardware", 0))
                 ' Enumeration: the menu of its labels.
                 RaiseMouse(f, "OnNodeMouseDoubleClick", find("fmxMode"), MouseButtons.Left, find("fmxMode").Bounds.X + 2)
                 ' The items follow the order of the labels, so index 2 below is test(3).
                 Assert.Equal({"off(1)", "on(2)", "test(3)"}, f.cmsEnum.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray())
                 f.cmsEnum.Items(2).PerformClick()
                 f.cmsEnum.Close()
                 ' The set is complete once Timer1 stops; the frame is read only after that.
                 WaitFor(Function() Not f.Timer1.Enabled)
                 Assert.Equal("3", Frame.ValueText(1, "fmxMode", 0))
                 Assert.EndsWith(": test", find("fmxMode").Text)
                 ' An enumeration numbered from 0: the value shows the label of its number.
                 Dim mode = Mib("fmxMode"), labels = MibData(mode).mtsEnum
                 ' A label list that starts at idle(0) checks that value 0 shows the label
                 ' numbered 0. The original list comes back in Finally even if a click throws.
                 MibData(mode).mtsEnum = " idle(0), off(1), on(2), test(3) "
                 Try
                     RaiseMouse(f, "OnNodeMouseDoubleClick", find("fmxMode"), MouseButtons.Left, find("fmxMode").Bounds.X + 2)
                     f.cmsEnum.Items(0).PerformClick()
                     f.cmsEnum.Close()
                     WaitFor(Function() Not f.Timer1.Enabled)
                 Finally
                     MibData(mode).mtsEnum = labels
                 End Try
                 Assert.Equal("0", Frame.ValueText(1, "fmxMode", 0))
                 Assert.EndsWith(": idle", find("fmxMode").Text)
                 ' Table column: the x position picks the row.
                 Dim level = find("fmxChannelLevel")
                 ' Each colon-separated part gets an equal share of the node's width. With the
                 ' name and four rows there are five parts, and an x of three pitches plus one
                 ' lands in the fourth part, which is row 3.
                 Dim pitch = level.Bounds.Width \ (level.Text.Count(Function(c) c = ":"c) + 1)
                 SetValue(f, level, "77", level.Bounds.X + 3 * pitch + 1)
                 Assert.Equal("77", Frame.ValueText(1, "fmxChannelLevel", 3))
                 Assert.Equal("77", level.Text.Split(":"c)(3).Trim())
             End Sub)
    End Sub

    <Fact>
    Public Sub AnIntegerEntryTakesNoLetters()
        OnUi(Sub()
                 Dim f = Browser()
                 Dim gain = AllNodes(Slot1(f).Nodes).First(Function(n) n.Text.StartsWith("fmxGain"))
                 RaiseMouse(f, "OnNodeMouseDoubleClick", gain, MouseButtons.Left, gain.Bounds.X + 2)
                 Dim letter As New KeyPressEventArgs("x"c), digit As New KeyPressEventArgs("4"c)
                 ' OnKeyPress is protected, so reflection invokes it to raise KeyPress on the
                 ' entry box as a typed key would.
                 Dim press = GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance)
                 press.Invoke(f.txtDataEntry, {letter})
                 press.Invoke(f.txtDataEntry, {digit})
                 f.txtDataEntry.Visible = False
                 ' Handled set to true means the box's handler rejected the key.
                 Assert.True(letter.Handled)
                 Assert.False(digit.Handled)
             End Sub)
    End Sub

    <Fact>
    Public Sub ReadOnlyAndBadValueRepliesAreReported()
        OnUi(Sub()
                 Dim f = Browser()
                 Dim slot = Slot1(f)
                 Dim counts = f.iStats.ToArray()
                 Dim descr = Mib("sysDescr"), gain = Mib("fmxGain")
                 MibData(descr).mtsAccess = ctsReadWrite        ' the frame keeps sysDescr read-only
                 MibData(gain).mtiSyntax = tSmiSyntax.smiIPADDRESS ' the frame holds an INTEGER
                 Try
                     ' The browser now sends both SETs. The frame answers status 4 (readOnly) for
                     ' sysDescr. For fmxGain it answers status 3 (badValue), because its entry tag
                     ' 2 differs from the IpAddress tag 0x40 that was sent.
                     SetValue(f, slot.Nodes(0), "renamed")
                     SetValue(f, AllNodes(slot.Nodes).First(Function(n) n.Text.StartsWith("fmxGain")), "1.2.3.4")
                 Finally
                     MibData(descr).mtsAccess = ctsReadOnly
                     MibData(gain).mtiSyntax = tSmiSyntax.smiINT
                 End Try
                 WaitFor(Function() Messages.Count = 2)
                 Assert.Equal({"The module has reported that this object is not Writeable. No action took place.",
                               "The module has reported a bad value in the last message. No action took place."}, Messages.ToArray())
                 ' As with noSuchName at iStats(1), the test expects index 3 to count the readOnly
                 ' reply and index 2 the badValue reply.
                 Assert.Equal(counts(3) + 1UI, f.iStats(3))
                 Assert.Equal(counts(2) + 1UI, f.iStats(2))
                 ' A refused SET leaves the frame's value unchanged.
                 Assert.Contains("FENROVIO fmx4100", Frame.ValueText(1, "sysDescr", 0))
             End Sub)
    End Sub

    <Fact>
    Public Sub AnEmptySlotTimesOutAfterTwoResends()
        OnUi(Sub()
                 Dim f = Browser()
                 ' Walk the frame first so its slot nodes exist.
                 ClickNode(f, f.Tree1.Nodes(0))
                 Dim counts = f.iStats.ToArray()
                 ' Slot 2 holds noAgent, so the frame has no objects for it and sends no reply.
                 ' The browser resends twice, so iStats(6) rises by 2, and then it counts one
                 ' timeout in iStats(7).
                 ClickNode(f, Node(f, "Slot 2 "))
                 Assert.Equal({"The request has timed out without a reply"}, Messages.ToArray())
                 Assert.Equal(counts(6) + 2UI, f.iStats(6))
                 Assert.Equal(counts(7) + 1UI, f.iStats(7))
             End Sub)
    End Sub

    <Fact>
    Public Sub PollWalksTheSlotAgainUntilStopped()
        OnUi(Sub()
                 Dim f = Browser()
                 Dim gain = AllNodes(Slot1(f).Nodes).First(Function(n) n.Text.StartsWith("fmxGain"))
                 ' PollTime is a private field of frmMain; reflection sets it to 2 before polling
                 ' starts.
                 GetType(frmMain).GetField("PollTime", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, 2)
                 f.Tree1.SelectedNode = gain
                 f.mnuPoll.DropDownItems(0).PerformClick()
                 ' Starting a poll moves the selection from fmxGain up to its slot node.
                 Assert.Equal("Slot 1 ", f.Tree1.SelectedNode.Text.Substring(0, 7))
                 Assert.True(f.txtCountdown.Visible)
                 WaitFor(Function() Not f.Timer1.Enabled)
                 Dim packets = f.iStats(5)
                 ' More than 20 further packets show that the slot has been walked again.
                 WaitFor(Function() f.iStats(5) > packets + 20UI, 8)
                 f.mnuPoll.DropDownItems(1).PerformClick()
                 WaitFor(Function() Not f.Timer1.Enabled)
                 Assert.False(f.Timer2.Enabled)
                 Assert.False(f.txtCountdown.Visible)
                 Assert.True(f.mnuPoll.DropDownItems(0).Enabled)
             End Sub)
    End Sub

    <Fact>
    Public Sub StatisticsShowTheCountsAndResetZeroesThem()
        OnUi(Sub()
                 Dim f = Browser()
                 ClickNode(f, f.Tree1.Nodes(0))
                 f.mnuStat.PerformClick()
                 ' Item 5 of the statistics menu shows iStats(5), the packet count, which the walk
                 ' has made non-zero.
                 Assert.Equal("Packets    : " & f.iStats(5), f.mnuStat.DropDownItems(5).Text)
                 Assert.NotEqual(0UI, f.iStats(5))
                 ' Item 11 zeroes the counters, as the packet line of 0 that follows shows.
                 f.mnuStat.DropDownItems(11).PerformClick()
                 f.mnuStat.PerformClick()
                 Assert.Equal("Packets    : 0", f.mnuStat.DropDownItems(5).Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub ClearSlotRemovesTheNodesBelowTheSlot()
        OnUi(Sub()
                 Dim f = Browser()
                 Dim slot = Slot1(f)
                 f.Tree1.SelectedNode = AllNodes(slot.Nodes).First(Function(n) n.Text.StartsWith("fmxGain"))
                 f.mnuClear.PerformClick()
                 ' Clearing from a node below the slot selects the slot itself and empties it,
                 ' while the other children of the frame node stay.
                 Assert.Same(slot, f.Tree1.SelectedNode)
                 Assert.Equal(0, slot.Nodes.Count)
                 Assert.NotEqual(0, f.Tree1.Nodes(0).Nodes.Count)
             End Sub)
    End Sub
End Class
