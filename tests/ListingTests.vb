''' <summary>
''' Tests of the main window's dialogs: the MIB listing, the frames (options) grid and the About
''' menu. A dialog opened modally by a menu click is driven through OnDialog, which the harness runs
''' from a timer tick while PerformClick waits, so values captured inside it are ready once the
''' click returns. All tests share one main form and one ini file, so the frames test ends by
''' restoring the first start's two frames and their ports for the tests that follow.
''' </summary>
Public Class ListingTests
    ''' <summary>An edit of a grid cell, then a move to the next cell; False when the validation kept the cell.</summary>
    Private Shared Function Edit(grid As DataGridView, column As Integer, row As Integer, text As String) As Boolean
        grid.CurrentCell = grid(column, row)
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
        ' Moving the current cell commits the edit and runs validation. (column + 1) Mod 4 wraps
        ' within the four columns, e.g. column 3 moves to column 0. If validation refuses, the
        ' cell stays in its column and the result is False.
        grid.CurrentCell = grid((column + 1) Mod 4, row)
        Return grid.CurrentCell.ColumnIndex <> column
    End Function

    ''' <summary>
    ''' OnDialog must be set before the click, because the click does not return until the options
    ''' form closes.
    ''' </summary>
    Private Shared Sub Options(f As frmMain, edits As Action(Of DataGridView), Optional save As Boolean = True)
        OnDialog = Sub(d)
                       Dim o = CType(d, frmOptionsEdit)
                       edits(o.dgvOptions)
                       If save Then o.mnuSave.PerformClick() Else o.mnuExit.PerformClick()
                   End Sub
        f.mnuOptions.PerformClick()
    End Sub

    Private Shared Function Frames(f As frmMain) As String()
        ' Example: a root node named A00-0 with text Studio gives "A00-0 Studio".
        Return f.Tree1.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name & " " & n.Text).ToArray()
    End Function

    <Fact>
    Public Sub MibListingShowsEveryObjectFindsAModuleAndListsAnEnumeration()
        OnUi(Sub()
                 Dim f = Browser()
                 Dim rows As String() = Nothing, top = "", enumItems As String() = Nothing
                 ' Sent through the protected OnKeyPress; its Handled flag is asserted afterwards.
                 Dim letter As New KeyPressEventArgs("a"c)
                 OnDialog = Sub(d)
                                Dim m = CType(d, frmShowMibs)
                                rows = m.lvwMibs.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToArray()
                                GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m.txtFind, {letter})
                                m.txtFind.Text = "4100"
                                top = m.lvwMibs.TopItem.SubItems(2).Text
                                ' List rows sit one index below their MibData entry, matching the
                                ' row count of MibData.Length - 1 asserted below.
                                Dim mode = m.lvwMibs.Items(Mib("fmxMode") - 1)
                                mode.EnsureVisible()
                                Dim cell = mode.SubItems(3).Bounds
                                ' A mouse up inside the fourth column of the fmxMode row opens the
                                ' enumeration menu, cmsEnum.
                                GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance) _
                                    .Invoke(m.lvwMibs, {New MouseEventArgs(MouseButtons.Left, 1, cell.X + 2, cell.Y + 2, 0)})
                                enumItems = m.cmsEnum.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray()
                                m.cmsEnum.Close()
                            End Sub
                 f.mnuMibs.PerformClick()
                 Assert.Equal(MibData.Length - 1, rows.Length)
                 Assert.Contains(Mib("slotOID") & "|1.3.6.1.4.1.20462.3.1.1.1.2|slotOID|OID|Read|The product of the module in the slot; noAgent when the slot is empty.", rows)
                 Assert.Contains(Mib("fmxName") & "|1.3.6.1.4.1.20462.3.4100.1|fmxName|DisplayStr|Both|The name given to the module.", rows)
                 Assert.True(letter.Handled)
                 Assert.Equal("fmx4100", top)
                 Assert.Equal({"off(1)", "on(2)", "test(3)"}, enumItems)
             End Sub)
    End Sub

    <Fact>
    Public Sub FramesEditorChecksFillsInSavesAndTheTreeFollows()
        OnUi(Sub()
                 Dim f = Browser()
                 Dim kept As Boolean, filled As String() = Nothing, community = ""
                 ' Kept so that the last edit can give the first two frames back their original
                 ' ports.
                 Dim firstPort = PrjBrowseW.Globals.Options(0, 3), secondPort = PrjBrowseW.Globals.Options(1, 3)
                 Options(f, Sub(g)
                                Assert.Equal(26, g.Rows.Count)
                                kept = Edit(g, 0, 2, "127.0.0.300")
                                ' CancelEdit drops the rejected text before the next edit of the
                                ' same cell.
                                g.CancelEdit()
                                Assert.True(Edit(g, 0, 2, "127.0.0.1"))
                                ' After a valid address, the row's other cells hold the values
                                ' asserted below: name, community 0@public and port 161.
                                filled = Enumerable.Range(0, 4).Select(Function(c) CStr(g(c, 2).Value)).ToArray()
                                Edit(g, 2, 2, "private")
                                community = CStr(g(2, 2).Value)
                                Edit(g, 1, 0, "Studio")
                                ' Clearing row 1's address removes that frame. The tree keeps
                                ' Studio and Frame 2, and the saved line has four empty fields in
                                ' its place.
                                Edit(g, 0, 1, "")
                            End Sub)
                 Assert.False(kept)
                 Assert.Equal({"The address does not appear to be a valid IPv4 address. Please re-edit it"}, Messages.ToArray())
                 Assert.Equal({"127.0.0.1", "Frame 2", "0@public", "161"}, filled)
                 Assert.Equal("0@private", community)
                 Assert.Equal({"A00-0 Studio", "C00-0 Frame 2"}, Frames(f))
                 Dim saved = IO.File.ReadAllText(IO.Path.Combine(Folder, "IRTsnmp.ini"))
                 Assert.StartsWith("127.0.0.1,Studio,0@public," & PrjBrowseW.Globals.Options(0, 3) & ",,,,,127.0.0.1,Frame 2,0@private,161,", saved)
                 Dim before = CType(PrjBrowseW.Globals.Options.Clone(), String(,))
                 ' Reading the saved file back must reproduce the same Options array.
                 GetType(frmMain).GetMethod("ReadOptions", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
                 Assert.Equal(before, PrjBrowseW.Globals.Options)
                 ' Exit leaves the frames as they are; then the first start's frames come back.
                 Options(f, Sub(g) Edit(g, 1, 0, "Lost"), save:=False)
                 Assert.Equal({"A00-0 Studio", "C00-0 Frame 2"}, Frames(f))
                 ' With no address left, Save writes the default row.
                 Options(f, Sub(g)
                                Edit(g, 0, 0, "")
                                Edit(g, 0, 2, "")
                            End Sub)
                 Assert.Equal("The list is empty, so a default row has been inserted", Messages.Last())
                 Assert.StartsWith("192.168.0.100,,0@public,161,,,,,,,,,", IO.File.ReadAllText(IO.Path.Combine(Folder, "IRTsnmp.ini")))
                 Options(f, Sub(g)
                                ' The original two frames and ports are restored, and row 2 is
                                ' cleared. The order of the root nodes is not asserted, so the
                                ' names are compared sorted.
                                Edit(g, 0, 0, "127.0.0.1") : Edit(g, 1, 0, "Frame 1") : Edit(g, 3, 0, firstPort)
                                Edit(g, 0, 1, "127.0.0.1") : Edit(g, 1, 1, "Frame 2") : Edit(g, 3, 1, secondPort)
                                Edit(g, 0, 2, "")
                            End Sub)
                 Assert.Equal({"A00-0 Frame 1", "B00-0 Frame 2"}, Frames(f).OrderBy(Function(s) s).ToArray())
             End Sub)
    End Sub

    <Fact>
    Public Sub AboutListsTheProgramAndTheLocalAddress()
        OnUi(Sub()
                 Dim f = Browser()
                 Dim about = f.mnuAbout.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray()
                 Assert.Equal({"FENROVIO", "FENROVIO SNMP Browser", "PrjBrowseW", Folder, "Version 1:0:0"}, about.Take(5).ToArray())
                 ' The expected text has two spaces after "is".
                 Assert.Matches("^Local IP is  \d+\.\d+\.\d+\.\d+$", about(5))
             End Sub)
    End Sub
End Class
