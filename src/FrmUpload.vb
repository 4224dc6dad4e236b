Imports System.IO
Imports System.Net
Imports System.Net.Sockets
''' <summary>
''' Exchange order: currentBoot status on show, write request and data blocks, verifyBin,
''' currentBoot again, then burnBoot and reconfig. btnTry's text records whether the temporary
''' program is running.
''' </summary>
Public Class frmUpload
    '   Upload is initiated by the request to reconfigure the module to the default program
    '   The reply indicates successful reconfiguration of the module then 5 seconds will elapse before
    '   retrieving the status to allow for the reboot
    '   The request then is to copy the currentBoot to the defaultBoot.
    '   While this is happening the firmware will lock out all data transactions and the module will reject
    '   any other requests for the duration ( up to a minute )
    '   Reply of 0201 implies 201 error "Copy process started OK"
    '   The reply can be awaited as there will not be a second udp in the queue unless it is a spurious one.

    ' Use a filestream to get the file from the harddisk and tftp it to the module
    Dim fsSource As FileStream

    '   TftpClient is the udpclient that will be receiving and sending the blocks
    Dim TftpClient As UdpClient

    ' TftpPort number is the module port number in use
    Private TftpBlockNo As UInt16
    Private TftpBlockBytes(1) As Byte
    Private TftpBytesLastSent As Integer
    Private TftpBytesSent As UInt32 = 0
    Private BinFileName As String = ""
    Private TftpEndPoint As New IPEndPoint(0, 0)
    Private TftpReceived() As Byte
    Private TftpPort As Integer
    Private sCurrentFrame As String = ""
    Private sFileName As String = ""
    Private SOIdBER(20) As Byte
    Private TimerTftpPass2 As Boolean = False

    ''' <summary>
    ''' btnExit_Click compares btnTry.Text with sbtnTryActive to tell whether the module is on the
    ''' temporary program, so these captions are state as well as labels.
    ''' </summary>
    Private Const sbtnTryNormal As String = "Try Temporary Program"
    Private Const sbtnTryActive As String = "Restore Original Program"

    Private Sub frmUpload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim i As Integer
        Dim Index As Integer = 0
        Dim sNodeText As String = ""
        Dim NoAgentIndex As Integer = 0

        Me.TopMost = True
        AddHandler lbxLog.DrawItem, AddressOf DrawItemHandler

        ' The local port is fixed at 16559, so creating the client throws SocketException if
        ' another socket already holds it.
        TftpClient = New UdpClient(16559)      ' create a socket to receive from and send to
        TftpBlockNo = 0
        '   Format the form for this module type
        btnTry.Text = sbtnTryNormal
        '   This timer should not fire any faster than the Module Update support timer
        ' else the poll timer will no be able to reset the module type for this module
        '   It has been set to 2 seconds if the process has timed out. However a successful
        ' upload and verification cycle may take up to 25 seconds while the flash memory
        ' is updated . Since the verify action is blocking any other timers so long as tis is
        ' the date the timer expire interval has been increased. the timer for the module
        ' type reset has also been extended so that if the tftp timer runs after that then
        ' the module type reset has already occurred. if not the timers will be off course.
        timerTftp.Interval = frmMain.UpdateTime * 1000
        ' With UpdateTime 8 this gives 8000 ms for timerTftp and 7500 ms here, so the PSU update
        ' switch-off runs before the transfer timer fires.
        TimerReBootDelay.Interval = frmMain.UpdateTime * 1000 - 500
        ' Initialise the controls for the particular module
        txtFileName.Text = ""
        txtFileSize.Text = ""
        txtDateSaved.Text = ""
        ' set the firmware platform file name
        ' get the slot number from the name of the selected node in the treeview
        sCurrentFrame = frmMain.Tree1.SelectedNode.Name(0)
        txtFrame.Text = Options(Asc(sCurrentFrame) - Asc("A"), 1)
        txtBytesSent.Text = ""

        ' find out what type of module this is using the NoAgent proceedure in WriteToFile
        ' and find the module type
        For NoAgentIndex = 1 To UBound(MibData)
            ' If no entry is named noAgent, NoAgentIndex ends one past UBound(MibData).
            If MibData(NoAgentIndex).mtsName = "noAgent" Then Exit For
        Next
        '   Expand the relevant tree control node so that the node text can be retrieved
        ' first set the NodeText variable so that a character in it can be used to work out 
        ' the slot
        sNodeText = frmMain.Tree1.Nodes.Find(sCurrentFrame & "0" & iMibUpdateIndex & "-0", True)(0).Text
        Index = sNodeText.LastIndexOf("(")
        ' Val stops at the first non-digit, so "(13)" gives 13. Slot 13 is treated as slot 0, the
        ' PSU position.
        Index = Val(sNodeText.Substring(Index + 1))
        If Index = 13 Then Index = 0
        ' Outside 0 to 13, txtSlot stays empty and frmUpload_Shown closes the form.
        If (Index >= 0) And (Index < 14) Then   ' Module slot
            txtSlot.Text = Index
            ' if this is an active module then it will show in the main panel
            ' The type will be listed in the Node text as object:  Type
            If Index = 0 Then
                ' Get the PSU controller type
                '   5/10/07    change sysDescr to sysObjectID as the first number also gives the
                '   application number   >= 8300 not all fenrovioPSU do have (different versions)
                ' the description, but the object ID is always set .
                For i = 1 To UBound(MibData)
                    If MibData(i).mtsName = "sysObjectID" Then Exit For
                Next i
                sNodeText = frmMain.Tree1.Nodes.Find(sCurrentFrame & "0" & i & "-0", True)(0).Text
            Else
                '   5/10/07    change sysDescr to sysObjectID as the first number also gives the
                '   application number   >= 8300 not all fenrovioPSU do have (different versions)
                ' the description, but the object ID is always set .
                sNodeText = frmMain.Tree1.Nodes.Find(sCurrentFrame & "0" & sMibSlotOidIndex &
                                                     "-" & Hex(Index), True)(0).Text
            End If
            Index = sNodeText.LastIndexOf(":")
            ' The type is the text after ": ". Index + 2 skips the colon and one space.
            txtType.Text = sNodeText.Substring(Index + 2).Trim
            If txtType.Text = "noAgent" Or txtType.Text = "fenrovioPSU" Then
                txtType.ForeColor = Drawing.Color.Red
                ' noAgent and fenrovioPSU both build the expected ID from the noAgent MIB entry.
                Index = NoAgentIndex
            Else
                txtType.ForeColor = Drawing.Color.Black
                ' This search starts at 0, unlike the others. With no match, Index ends one past
                ' UBound(MibData).
                For Index = 0 To UBound(MibData)
                    If MibData(Index).mtsName = txtType.Text Then Exit For
                Next
            End If

            '   Process the id so that the first number is uniquely defined
            ' at command.microModule or fenrovioPSU.microModule 
            frmMain.OidToBERS(SOIdBER, Index, 0)
            ' adjust the first number in accordance with the firmware
            ' the OID may only have one byte, at 2 it may be an fenrovioPSU which has two extra numbers
            SOIdBER(0) -= 1        ' set for a microModule 
            '   Find out what tftp port the module is using and set in in tftpPort variable
            TftpPort = 69
            For i = 1 To UBound(MibData)
                If MibData(i).mtsName = "updatePort" Then
                    sNodeText = frmMain.Tree1.Nodes.Find(sCurrentFrame & "0" & i & "-0", True)(0).Text
                    ' A non-numeric port text gives 0.
                    TftpPort = Val(sNodeText.Substring(sNodeText.LastIndexOf(":") + 2))
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub frmUpload_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

        ' btnTry is hidden by the designer and only appears after a right click on the form.
        If e.Button = Windows.Forms.MouseButtons.Right Then btnTry.Visible = True
    End Sub


    Private Sub frmUpload_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        If txtSlot.Text = "" Then
            MsgBox(" No modules have been enabled for Updating.")
            btnExit_Click(sender, e)
            Exit Sub
        End If

        sFileName = "currentBoot"
        Call StartSending(TftpRrq)
        ' Only one receive is outstanding at a time. Tftp_DataArrival posts the next one.
        TftpClient.BeginReceive(AddressOf TftpHandling, 0)
    End Sub

    Private Sub txtFileName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFileName.Click

        Dim OpenFileDlg As New OpenFileDialog
        Dim SelectedFile As FileInfo
        Dim TestBuf() As Byte        ' read buf for the platform ID
        Dim i As Integer

        ' Closing here stops a previously selected file staying open when another is chosen.
        If Not fsSource Is Nothing Then fsSource.Close()   ' the module has not yet been updated
        btnUpload.Enabled = False
        txtFileName.Text = ""
        txtBytesSent.Text = ""
        txtFileSize.Text = ""
        txtDateSaved.Text = ""

        ' Set the dialog properties and show it
        OpenFileDlg.Title = "Upload File Selection"
        OpenFileDlg.InitialDirectory = My.Application.Info.DirectoryPath
        OpenFileDlg.Filter = "All files (*.*)|*.*|Bin Files (*.bin)|*.bin"
        ' FilterIndex is 1-based, so *.bin is preselected.
        OpenFileDlg.FilterIndex = 2

        ' Display the dialog box and read the contents of the file selected
        If OpenFileDlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            MsgBox("No useable file was selected. Upload will be abandoned", MsgBoxStyle.Information, _
                    "No Selected File")
        Else
            Try
                fsSource = New FileStream(OpenFileDlg.FileName, FileMode.Open, FileAccess.Read)
            Catch e2 As Exception
                MsgBox("The file could not be read:" & e2.Message, MsgBoxStyle.Information, " File Open Error")
                Return
            End Try
            '  Ignore the old type BER when looking at the firmware ID as we already 
            ' know which module type is to be changed.
            ReDim TestBuf(256)
            fsSource.Read(TestBuf, 0, 1)
            fsSource.Read(TestBuf, 1, TestBuf(0))


            For i = 0 To SOIdBER(0)
                If TestBuf(i) <> SOIdBER(i) Then
                    MsgBox("The file selected is not for an " & txtType.Text & " module.", _
                           MsgBoxStyle.Information, " File Content Error")
                    fsSource.Close()
                    Exit Sub
                End If
            Next
            ' we now know that the file selection is for the relevant 
            ' module. now update the form.
            fsSource.Position = 0                ' what if the file is empty e.g. nul characters ?
            SelectedFile = New System.IO.FileInfo(OpenFileDlg.FileName)
            txtFileName.Text = SelectedFile.Name
            txtFileSize.Text = SelectedFile.Length
            txtDateSaved.Text = SelectedFile.LastWriteTime
            If Not fsSource Is Nothing Then
                btnUpload.Enabled = True
                lbxLog.TopIndex = lbxLog.Items.Add(SelectedFile.Name & " selected for upload")
            End If
        End If
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        '   Send the file name and command type
        sFileName = txtFileName.Text
        ' A previous attempt may have left the stream part-way through the file.
        fsSource.Position = 0
        txtBytesSent.Text = "0"
        ' Module commands go as read requests, with the command as the file name.
        StartSending(TftpWrq)
        lbxLog.TopIndex = lbxLog.Items.Add("Uploading")
    End Sub

    Private Sub btnReprogram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReprogram.Click

        '1D 20 00 01 00 00 00 00           ' Reply to the previous message

        'Frame : 003,Slot : 010
        '1D 20 00 0A 0A 00 00 00           ' Reply to the previous message
        sFileName = "burnBoot"
        TimerTftpPass2 = False
        Call StartSending(TftpRrq)
        lbxLog.TopIndex = lbxLog.Items.Add("Copying the program to default area")
        btnReprogram.Enabled = False
        Cursor = Windows.Forms.Cursors.WaitCursor
    End Sub

    Private Sub btnTry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTry.Click
        sFileName = "reconfig"
        Call StartSending(TftpRrq)
        Cursor = Windows.Forms.Cursors.WaitCursor
    End Sub


    Sub StartSending(ByVal GetSet As Byte)
        ' 201 bytes hold 2 opcode bytes, the name, its terminator and the 6-byte mode, so names
        ' longer than 192 characters overflow the buffer.
        Dim SendBytes(200) As Byte
        Dim Fnm() As Byte
        Dim ByteIndex As Integer = 0
        Dim IndexIn As Integer

        ' at this point the tftp server in the module is awaiting a  reply
        ' a 4 digit software hex code is required i.e. 01 83 etc. in 2 bytes
        '   Initialise the buffers for the blocks to send ( 512 bytes of data plus 2 for 
        '   the size in receiving in the filetransfer control in the VB program
        ReDim Fnm(5)
        ' The mode is the null-terminated TFTP binary mode string.
        Fnm(0) = 111    ' ASCII o
        Fnm(1) = 99     ' ASCII c
        Fnm(2) = 116    ' ASCII t
        Fnm(3) = 101    ' ASCII e
        Fnm(4) = 116    ' ASCII t
        Fnm(5) = 0                        ' terminator
        TftpBlockNo = 0
        TftpBytesSent = 0
        TftpBytesLastSent = 0
        SendBytes(0) = 0
        SendBytes(1) = GetSet       ' send is to transfer on the module fenrovio commands port 559
        ByteIndex = 2
        For IndexIn = 0 To sFileName.Length - 1
            ' A character above 255 raises OverflowException on the Byte conversion.
            SendBytes(ByteIndex) = AscW(sFileName(IndexIn))
            ByteIndex += 1
        Next
        SendBytes(ByteIndex) = 0     ' terminator for the file name in a file transfer
        ByteIndex += 1
        For IndexIn = 0 To UBound(Fnm)
            SendBytes(ByteIndex) = Fnm(IndexIn)
            ByteIndex += 1
        Next
        ' Requests go to the configured address and TftpPort. Data blocks later go to
        ' TftpEndPoint, the address and port the reply came from.
        TftpClient.Send(SendBytes, ByteIndex, frmMain.txtRxIP.Text, TftpPort)
        ' Every request restarts the timer. TimerTftp_Tick decides what a timeout means from
        ' sFileName.
        timerTftp.Enabled = True
    End Sub

    Public Delegate Sub CallTftp_DataArrival()

    Sub TftpHandling(ByVal Result As IAsyncResult)
        Dim HandlerAddress As CallTftp_DataArrival = _
            AddressOf Tftp_DataArrival
        Try
            ' EndReceive stores the sender in TftpEndPoint, which the data blocks are sent back
            ' to.
            TftpReceived = TftpClient.EndReceive(Result, TftpEndPoint)
            '   A sub routine processing a packet of more than 65536 bytes will block
            ' the program until it has been completed, I therefore post an invoke
            ' to allow the program to continue receiving packets in the background
            Me.Invoke(HandlerAddress)
        Catch ExceptItem As ObjectDisposedException
            ' After the socket is closed by btnExit_Click no further receive is posted, so the
            ' receive chain stops here.
            Exit Sub
        Catch ExceptItem As SocketException
            ' An unreachable report, as while the module reboots, ends only this receive. Mono may
            ' also report the socket's closing so, and then the chain ends.
            Try
                TftpClient.BeginReceive(AddressOf TftpHandling, 0)
            Catch Closed As ObjectDisposedException
            End Try
        Catch ExceptItem As Exception
            MsgBox(ExceptItem.Message)
        End Try
    End Sub

    ' Set up a series of static variables for this routine, only initialised once.
    ' applying these to a centralised routine at a module level will create a problem
    ' unless they are resolved by a critical section of the routine that changes or 
    ' accesses them.
    ' This should include various objects as well, and generally prevent global variables
    Sub Tftp_DataArrival()
        ' Being Static, the last block stays in FileBuf, so a repeated acknowledge resends the
        ' same bytes. FileBuf(0) is never written and stays 0, the high opcode byte.
        Static FileBuf(515) As Byte ' receive buffer with extra byte to allow for the Firmware 
        Static BytesRead As Integer = 0  ' amount of data in the buffer
        Dim TftpBlockMin1Bytes() As Byte

        ' Only datagrams from the module that carry an opcode and a block or response code are handled
        If TftpReceived Is Nothing OrElse TftpReceived.Length < 4 OrElse Not IsFromModule(TftpEndPoint) Then
            ' The receive must be re-posted before leaving, or no later datagram is handled.
            TftpClient.BeginReceive(AddressOf TftpHandling, 0)
            Exit Sub
        End If

        ' Any valid datagram stops the timer. Each path that still awaits a reply restarts it.
        timerTftp.Enabled = False
        TftpBlockBytes = BitConverter.GetBytes(TftpBlockNo)
        ' TftpBlockNo - 1 is computed as Integer, giving four bytes. At block 0 it is -1, all
        ' bytes &HFF.
        TftpBlockMin1Bytes = BitConverter.GetBytes(TftpBlockNo - 1)
        ' An error packet carries the module status code in byte 3.
        If TftpReceived(0) = 0 Then
            ' Check the type of transfer that the response is to.
            If TftpReceived(1) = TftpAck Then
                ' discard acknowledges with another in the queue and which are duplicated
                If TftpReceived(2) = TftpBlockMin1Bytes(1) And TftpReceived(3) = TftpBlockMin1Bytes(0) Then
                    ' Got a response to the previous block that has not yet been dealt with
                    TftpClient.Send(FileBuf, TftpBytesLastSent + 4, TftpEndPoint)
                    timerTftp.Enabled = True
                    ' The retransmit count wraps to 0 after 4294967295.
                    frmMain.iStats(9) = (CLng(frmMain.iStats(9)) + 1) Mod 4294967296.0
                ElseIf TftpBytesLastSent = 512 Or (TftpReceived(2) = 0 And TftpReceived(3) = 0) Then
                    '  Block responded to . now send the next block but not if the code is 0000 - bit vulnerable!
                    ' Even leaving out the requeest from the send routine will not stop a previous unreceived
                    ' reply from being dealt with unless its a unique code.
                    TftpBlockNo += 1    ' increment the block number
                    TftpBlockBytes = BitConverter.GetBytes(TftpBlockNo)
                    ' Read returns fewer than 512 at the end of the file. A short block ends the
                    ' transfer, and a file that is a multiple of 512 ends with a 0-byte block. For
                    ' example, a 1024-byte file sends two full blocks, then a header-only block 3.
                    TftpBytesLastSent = fsSource.Read(FileBuf, 4, 512)
                    ' send a block with a 03, packet file contents
                    FileBuf(1) = TftpData
                    FileBuf(2) = TftpBlockBytes(1)
                    FileBuf(3) = TftpBlockBytes(0)
                    TftpClient.Send(FileBuf, TftpBytesLastSent + 4, TftpEndPoint)
                    timerTftp.Enabled = True
                    TftpBytesSent += TftpBytesLastSent
                    txtBytesSent.Text = TftpBytesSent
                Else
                    Beep()
                    txtBytesSent.Text = TftpBytesSent
                    lbxLog.TopIndex = lbxLog.Items.Add(txtBytesSent.Text & " bytes uploaded")
                    '   verify the upload - assume the file is not over 65536 blocks !
                    sFileName = "verifyBin"
                    Call StartSending(TftpRrq)
                    Cursor = Windows.Forms.Cursors.WaitCursor
                    lbxLog.TopIndex = lbxLog.Items.Add("Waiting for verification of upload")
                End If   ' end of final acknowledge  or block acknowledge
            ElseIf TftpReceived(1) = TftpError Then      ' a response to a getset command
                Dim Encoding As New System.Text.ASCIIEncoding
                Dim ResponseString As String
                ' Capture the response of a getset commands PostFile string including the leading 
                '   response code.
                ResponseString = Encoding.GetString(TftpReceived, 4, Math.Max(UBound(TftpReceived) - 4, 0))
                Select Case TftpReceived(3)
                    Case &H10                   ' send the request to verify the upload
                        sFileName = "currentBoot"
                        ' The timer restarts with sFileName set to currentBoot, so its tick
                        ' re-sends the status request after the reboot wait.
                        TimerReBootDelay.Enabled = True
                        timerTftp.Enabled = True
                        lbxLog.TopIndex = lbxLog.Items.Add(ResponseString)
                    Case &H11                   ' Reconfigure successfully completed
                        btnTry.Text = sbtnTryNormal
                        btnTry.Enabled = False
                        btnTry.ForeColor = Drawing.Color.Black
                        btnReprogram.Enabled = False
                        lbxLog.TopIndex = lbxLog.Items.Add("Temporary program copied to default area")
                        ' send the request to verify the upload
                        sFileName = "reconfig"
                        ' Once the copy is done, reconfig restarts the module on the default
                        ' program.
                        Call StartSending(TftpRrq)
                        ' refresh the page when the reconfig is complete
                    Case &H12                   ' Reconfig check, verify complete reboot done, termination packet received from the bootptr
                        '1D 20 00 0A 0A 00 00 00           ' original file provider from file stream
                        '1D 20 00 01 00 00 00 00           ' Reply to the previous message
                        ' Could usefully reinstate the original buttons at this point as the object seems to be doing its job !
                        Cursor = Windows.Forms.Cursors.Default
                        lbxLog.TopIndex = lbxLog.Items.Add("Upload verified")
                        btnReprogram.Enabled = True
                        btnTry.Enabled = True
                    Case &H13       ' Reconfigure using the original program
                        btnTry.ForeColor = Drawing.Color.Black
                        btnTry.Text = sbtnTryNormal
                        lbxLog.TopIndex = lbxLog.Items.Add("Running on default program")
                        Cursor = Windows.Forms.Cursors.Default
                    Case &H14       ' Reconfigure has been invoked
                        btnTry.ForeColor = Drawing.Color.Red
                        btnTry.Text = sbtnTryActive
                        lbxLog.TopIndex = lbxLog.Items.Add("* Running on temporary program")
                        btnTry.Enabled = True
                        Cursor = Windows.Forms.Cursors.Default
                    Case Else
                        MsgBox(ResponseString, MsgBoxStyle.Information, _
                               "Upload Message")
                        lbxLog.TopIndex = lbxLog.Items.Add("* " & ResponseString)
                        Cursor = Windows.Forms.Cursors.Default
                End Select
            End If      ' End of getset reply
        End If      ' End of getset
        TftpClient.BeginReceive(AddressOf TftpHandling, 0)
    End Sub

    ''' <summary>
    ''' Only the address is compared, not the port. A name that cannot be resolved or parsed makes
    ''' every datagram count as foreign.
    ''' </summary>
    Private Function IsFromModule(ByVal Source As IPEndPoint) As Boolean
        Try
            For Each ModuleAddress As IPAddress In Dns.GetHostAddresses(frmMain.txtRxIP.Text)
                If ModuleAddress.Equals(Source.Address) Then Return True
            Next
        Catch ExceptItem As SocketException
        Catch ExceptItem As ArgumentException
        End Try
        Return False
    End Function

    Private Sub TimerTftp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerTftp.Tick

        timerTftp.Enabled = False
        ' sFileName holds the last command sent and selects how the timeout is handled.
        Select Case sFileName
            ' Verification gets no retry.
            Case "verifyBin" ' timedout when verifying so finish
                lbxLog.TopIndex = lbxLog.Items.Add("! Verification of upload timed out")
                MsgBox("The request to verify the upload has not been confirmed. No further progress is allowed.", _
                       MsgBoxStyle.Information, "Verify Timeout")
            Case "currentBoot"
                ' The currentBoot status request is re-sent on every tick until a reply arrives.
                StartSending(TftpRrq)
            Case "reconfig"
                lbxLog.TopIndex = lbxLog.Items.Add("! The request to change the operating program timed out.")
                MsgBox("The request to change the operating program timed out.", MsgBoxStyle.Information, _
                        "Program Change Timeout")
            Case "burnBoot"
                '   Pass 2 of the reconfig procedure.
                If Not TimerTftpPass2 Then   ' True after the first pass, in which case no further retries
                    ' burnBoot waits two intervals without re-sending, for example 16 s with
                    ' UpdateTime 8, because the copy may lock the module for up to a minute.
                    TimerTftpPass2 = True      ' Pass 1 done. start pass2
                    timerTftp.Enabled = True
                Else
                    lbxLog.TopIndex = lbxLog.Items.Add("! The request to reprogram the module timed out.")
                    MsgBox("The request to reprogram the module timed out.", MsgBoxStyle.Information, _
                            "Reprogram Timeout")
                End If
            Case Else
                MsgBox("The Upload has timed out. The transfer will be abandoned", MsgBoxStyle.Information, _
                        "Upload Timeout")
                lbxLog.TopIndex = lbxLog.Items.Add("! Upload of file timed out")
                ' Redo the connect, just in case the beginreceive fails on setting up
                fsSource.Position = 0
        End Select
        Cursor = Windows.Forms.Cursors.Default
    End Sub

    Private Sub TimerReBootDelay_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerReBootDelay.Tick

        TimerReBootDelay.Enabled = False
        ' Slot "0" is the PSU position.
        If txtSlot.Text = "0" Then  ' turn off the update for the PSU
            frmMain.UpdateOff(sCurrentFrame, "13")
        End If
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click

        Dim AckTry As Integer

        ' DefaultButton2 makes No the default, so pressing Enter keeps the form open.
        If btnTry.Text = sbtnTryActive Then
            AckTry = MsgBox("The module is not running on the default program. At the next reset or " & _
                "power recycle it will revert to the old program. Is this what you intend ?", _
                MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 _
                Or vbCritical, " Unstable State")
            If AckTry = vbNo Then Return
        End If
        frmMain.UpdateOff(sCurrentFrame, "14")
        ' Closing the socket makes the pending receive end with ObjectDisposedException, which
        ' TftpHandling ignores.
        If Not (TftpClient Is Nothing) Then TftpClient.Close()  ' close the udp communications port
        If Not fsSource Is Nothing Then fsSource.Close()   ' the module has not yet been updated
        timerTftp.Enabled = False
        Close()
    End Sub

    Private Sub DrawItemHandler(ByVal sender As Object, ByVal e As DrawItemEventArgs)
        Dim ParticularBrush As Brush
        Dim BrushColor As Color = Color.White

        ' Index is -1 when there is nothing to draw.
        If e.Index < 0 Then Return
        ' Log lines starting "!" are drawn light red and those starting "*" light yellow. Messages
        ' rely on these prefixes for their colour.
        If sender.Items(e.Index).ToString.StartsWith("!") Then
            BrushColor = Color.FromArgb(255, 192, 192)
        ElseIf sender.Items(e.Index).ToString.StartsWith("*") Then
            BrushColor = Color.FromArgb(255, 255, 176)
        End If
        ParticularBrush = New SolidBrush(BrushColor)
        e.Graphics.FillRectangle(ParticularBrush, e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height)
        Using LogFont As New Font(FontFamily.GenericSansSerif, 8.25, FontStyle.Regular)
            e.Graphics.DrawString(sender.Items(e.Index).ToString, LogFont, Brushes.Black, e.Bounds.Left, e.Bounds.Top)
        End Using
        ParticularBrush.Dispose()
        ParticularBrush = Nothing
    End Sub


End Class
