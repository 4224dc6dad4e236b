Public Class UploadTests
    ''' <summary>A firmware file: its length byte and the product's OID in BER, then filler.</summary>
    Private Shared Function Firmware(f As frmMain, product As String, size As Integer) As String
        Dim id(20) As Byte, bytes(size - 1) As Byte
        ' Fills id from the product's MIB entry. The 21-byte buffer leaves room for the encoded
        ' OID.
        f.OidToBERS(id, Mib(product), 0)
        For i = 0 To size - 1
            ' Filler is i Mod 251, so a lost or repeated block changes the bytes compared in
            ' ALostBlockGoesAgain.
            bytes(i) = CByte(i Mod 251)
        Next
        ' Example: if id(0) is 10, the file starts with 9 followed by id(1) through id(9).
        bytes(0) = CByte(id(0) - 1)
        Array.Copy(id, 1, bytes, 1, id(0) - 1)
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), product & ".bin")
        IO.File.WriteAllBytes(path, bytes)
        Return path
    End Function

    ''' <summary>A click on the file name box, and in the file dialog the file typed and Open pressed (none: Cancel).</summary>
    Private Shared Sub Choose(u As frmUpload, path As String)
        OnDialog = Sub(d)
                       If path Is Nothing Then Return
                       Dim all = Controls(d)
                       ' An exact type check excludes ComboBox subclasses. The editable drop-down
                       ' box is the dialog's file name entry.
                       all.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                       all.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
                   End Sub
        ' Clicking the file name box opens the file dialog modally. When path is Nothing, the
        ' action does nothing and the harness closes the dialog, which acts as Cancel.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(u.txtFileName, {EventArgs.Empty})
    End Sub

    Private Shared Function Controls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function

    Private Shared Function Log(u As frmUpload) As String()
        Return u.lbxLog.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray()
    End Function

    ''' <summary>updateMode set to slot 1 by SET, the frame walked, Update opened: the form once it has the module's status.</summary>
    Private Shared Function OpenUpdate(f As frmMain) As frmUpload
        ClickNode(f, f.Tree1.Nodes(0))
        SetValue(f, Node(f, "updateMode"), "1")
        ClickNode(f, f.Tree1.Nodes(0))
        Assert.True(f.mnuUpdate.Enabled)
        f.mnuUpdate.PerformClick()
        Dim u = PrjBrowseW.My.MyProject.Forms.frmUpload
        WaitFor(Function() Log(u).Contains("Running on default program"))
        Return u
    End Function

    Private Shared Sub Upload(u As frmUpload, path As String)
        Choose(u, path)
        u.btnUpload.PerformClick()
        WaitFor(Function() Log(u).Contains("Upload verified"))
    End Sub

    ''' <summary>The body with the upload form open (timer interval updateTime s); Exit afterwards.</summary>
    Private Shared Sub Updating(body As Action(Of frmMain, frmUpload), Optional updateTime As Integer = 10)
        OnUi(Sub()
                 Dim f = Browser()
                 ' Set before the form opens and reset to 10 in Finally, so later tests get the
                 ' usual interval.
                 f.UpdateTime = updateTime
                 Dim u = OpenUpdate(f)
                 Try
                     body(f, u)
                 Finally
                     f.UpdateTime = 10
                     u.btnExit.PerformClick()
                     WaitFor(Function() Not f.Timer1.Enabled)
                 End Try
             End Sub)
    End Sub

    <Fact>
    Public Sub AModuleTakesAFirmwareFileAndUpdateModeGoesBackOff()
        Updating(Sub(f, u)
                     Assert.Equal({"Frame 1", "1", "fmx4100"}, {u.txtFrame.Text, u.txtSlot.Text, u.txtType.Text})
                     Upload(u, Firmware(f, "fmx4100", 1300))
                     Assert.Equal("1300", u.txtBytesSent.Text)
                     Assert.Equal(1300, Frame.Uploaded(1).Length)
                     u.btnReprogram.PerformClick()
                     ' After reprogramming, the log shows the default program line a second time.
                     WaitFor(Function() Log(u).Count(Function(l) l = "Running on default program") = 2)
                     Assert.Contains("Temporary program copied to default area", Log(u))
                 End Sub)
        ' A separate OnUi, so Exit in Updating's Finally has already run before updateMode is
        ' checked.
        OnUi(Sub()
                 Assert.Equal("off (14)", Frame.ValueText(0, "updateMode", 0))
                 Assert.EndsWith(": off (14)", Node(Browser(), "updateMode").Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub OnlyAFileForTheModuleTypeIsTaken()
        Updating(Sub(f, u)
                     Choose(u, Firmware(f, "fenrovioPSU", 600))
                     Choose(u, Nothing)
                     ' The wrong product is refused, then Cancel ends the choice; Upload stays
                     ' disabled.
                     Assert.Equal({"The file selected is not for an fmx4100 module.", "No useable file was selected. Upload will be abandoned"}, Messages.ToArray())
                     Assert.False(u.btnUpload.Enabled)
                 End Sub)
    End Sub

    <Fact>
    Public Sub ALostBlockGoesAgain()
        Updating(Sub(f, u)
                     Dim retries = f.iStats(9)
                     Frame.LoseDataBlock = 2
                     Upload(u, Firmware(f, "fmx4100", 1300))
                     Assert.Equal(retries + 1UI, f.iStats(9))
                     Assert.Equal(IO.File.ReadAllBytes(IO.Path.Combine(IO.Path.GetTempPath(), "fmx4100.bin")), Frame.Uploaded(1))
                 End Sub)
    End Sub

    <Fact>
    Public Sub TryAndRestoreSwitchTheProgramAndAnUnansweredCommandTimesOut()
        Updating(Sub(f, u)
                     Upload(u, Firmware(f, "fmx4100", 700))
                     ' A right click on the form shows btnTry.
                     GetType(Form).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(u, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
                     Assert.True(u.btnTry.Visible)
                     u.btnTry.PerformClick()
                     WaitFor(Function() u.btnTry.Text = "Restore Original Program")
                     Assert.Contains("* Running on temporary program", Log(u))
                     u.btnTry.PerformClick()
                     WaitFor(Function() u.btnTry.Text = "Try Temporary Program")
                     ' With TftpPort changed, the next Try gets no answer. With updateTime 1, it
                     ' times out into the message asserted below.
                     GetType(frmUpload).GetField("TftpPort", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(u, f.iStats.Length)
                     u.btnTry.PerformClick()
                     WaitFor(Function() Messages.Count > 0)
                     Assert.Equal({"The request to change the operating program timed out."}, Messages.ToArray())
                 End Sub, updateTime:=1)
    End Sub
End Class
