' Stand-in for a FENROVIO frame (a device, not rebuilt): it answers the browser's SNMP v1
' GETNEXT and SET on 127.0.0.1, sends a trap after each SET and plays the update responder of
' the module in update mode. Its objects come from the MIB file the browser reads.

Public Class FrameStub
    Private Class Entry
        Public Oid As Integer()
        Public Tag As Byte
        Public Value As Byte()
        Public Writable As Boolean
    End Class

    Private Class Slot
        Public Product As Integer()
        Public Objects As New SortedList(Of Integer(), Entry)(New OidComparer)
        Public Requests As UInteger
        Public Temporary As Boolean
        Public Upload As Byte()
        Public Verified As Boolean
    End Class

    Private Class OidComparer
        Implements IComparer(Of Integer())
        Public Function Compare(a As Integer(), b As Integer()) As Integer Implements IComparer(Of Integer()).Compare
            For i = 0 To Math.Min(a.Length, b.Length) - 1
                If a(i) <> b(i) Then Return a(i).CompareTo(b(i))
            Next
            Return a.Length.CompareTo(b.Length)
        End Function
    End Class

    Private ReadOnly Names As New Dictionary(Of String, Integer())
    Private ReadOnly Slots(12) As Slot
    Private ReadOnly TrapNumbers As New Dictionary(Of String, Integer)
    Private ReadOnly Started As DateTime = DateTime.Now
    Private ReadOnly Snmp As UdpClient
    Private ReadOnly Tftp As UdpClient
    Private UpdateSlot As Integer = 14
    Private TftpLast As Integer
    ''' <summary>A test may set a block number whose first DATA packet is lost: the responder then repeats its last ACK.</summary>
    Public LoseDataBlock As Integer
    Public TrapPort As Integer = 162

    Public Shared Sub Main(args As String())
        Dim mib = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Mibs", "FENROVIO-MIB.my")
        If args.Length > 1 Then mib = args(1)
        Dim frame As New FrameStub(CInt(args(0)), mib)
        Console.WriteLine("FENROVIO frame stand-in on 127.0.0.1:" & args(0) & ", update responder on port " & frame.UpdatePort)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(Snmp.Client.LocalEndPoint, IPEndPoint).Port
        End Get
    End Property

    Public ReadOnly Property UpdatePort As Integer
        Get
            Return CType(Tftp.Client.LocalEndPoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub New(port As Integer, mibFile As String)
        Snmp = New UdpClient(New IPEndPoint(IPAddress.Loopback, port))
        Tftp = New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        LoadMib(IO.File.ReadAllText(mibFile), {"1", "3"})
        Listen(Snmp, AddressOf Answer)
        Listen(Tftp, AddressOf Respond)
    End Sub

    ''' <summary>The value the slot holds for a name and instance, as the browser shows text.</summary>
    Public Function ValueText(slotNo As Integer, name As String, instance As Integer) As String
        Dim e = Slots(slotNo).Objects(Names(name).Concat({instance}).ToArray())
        Select Case e.Tag
            Case 2 : Return Decode(e.Value).ToString()
            Case &H40 : Return String.Join(".", e.Value)
            Case Else : Return Encoding.ASCII.GetString(e.Value)
        End Select
    End Function

    ''' <summary>The bytes the module of a slot got in its last upload.</summary>
    Public Function Uploaded(slotNo As Integer) As Byte()
        Return Slots(slotNo).Upload
    End Function

    Private Sub LoadMib(text As String, moduleSlots As String())
        Names("sysDescr") = {1, 3, 6, 1, 2, 1, 1, 1} : Names("sysObjectID") = {1, 3, 6, 1, 2, 1, 1, 2}
        Names("sysUpTime") = {1, 3, 6, 1, 2, 1, 1, 3} : Names("sysContact") = {1, 3, 6, 1, 2, 1, 1, 4}
        Names("sysName") = {1, 3, 6, 1, 2, 1, 1, 5} : Names("sysLocation") = {1, 3, 6, 1, 2, 1, 1, 6}
        Names("sysServices") = {1, 3, 6, 1, 2, 1, 1, 7} : Names("ifNumber") = {1, 3, 6, 1, 2, 1, 2, 1}
        Names("enterprises") = {1, 3, 6, 1, 4, 1}
        text = text.Substring(text.IndexOf(";"c) + 1)
        Dim syntax As New Dictionary(Of String, String)
        Dim access As New Dictionary(Of String, String)
        Dim parent As New Dictionary(Of String, String)
        Dim order As New List(Of String)
        For Each m As Match In Regex.Matches(text, "(\w+)\s+(?:OBJECT IDENTIFIER|OBJECT-TYPE\s+SYNTAX\s+(.*?)\s+ACCESS\s+(\S+).*?)\s*::=\s*\{\s*(\w+)\s+(\d+)\s*\}", RegexOptions.Singleline)
            Dim name = m.Groups(1).Value
            Names(name) = Names(m.Groups(4).Value).Concat({CInt(m.Groups(5).Value)}).ToArray()
            syntax(name) = m.Groups(2).Value : access(name) = m.Groups(3).Value : parent(name) = m.Groups(4).Value
            order.Add(name)
        Next
        For Each m As Match In Regex.Matches(text, "(\w+)\s+TRAP-TYPE\s+ENTERPRISE\s+(\w+).*?::=\s*(\d+)", RegexOptions.Singleline)
            TrapNumbers(m.Groups(2).Value) = CInt(m.Groups(3).Value)
        Next
        Dim moduleProduct = order.First(Function(n) syntax(n) = "" AndAlso parent(n) = "fenrovioProducts" AndAlso n <> "fenrovioPSU" AndAlso n <> "noAgent")
        Dim productNames(12) As String
        For s = 0 To 12
            productNames(s) = If(s = 0, "fenrovioPSU", If(moduleSlots.Contains(Hex(s)), moduleProduct, "noAgent"))
            Slots(s) = New Slot With {.Product = Names(productNames(s))}
        Next
        For s = 0 To 12
            Dim productName = productNames(s)
            If productName = "noAgent" Then Continue For
            Dim sl = Slots(s)
            Add(sl, "sysDescr", 0, 4, Encoding.ASCII.GetBytes("FENROVIO " & productName & " in slot " & s), False)
            Add(sl, "sysObjectID", 0, 6, EncodeOid(sl.Product), False)
            Add(sl, "sysUpTime", 0, &H43, Nothing, False)
            Add(sl, "sysContact", 0, 4, Encoding.ASCII.GetBytes("frame administrator"), True)
            Add(sl, "sysName", 0, 4, Encoding.ASCII.GetBytes(productName & "-" & s), True)
            Add(sl, "sysLocation", 0, 4, Encoding.ASCII.GetBytes("rack 1"), True)
            Add(sl, "sysServices", 0, 2, Encode(72), False)
            Add(sl, "ifNumber", 0, 2, Encode(1), False)
            For Each name In order
                Dim oid = Names(name)
                If syntax(name) = "" OrElse syntax(name).StartsWith("SEQUENCE") OrElse Not oid.Take(sl.Product.Length).SequenceEqual(sl.Product) Then Continue For
                Dim tag = TagOf(syntax(name))
                If tag = 0 Then Continue For
                Dim writable = access(name).Contains("write")
                Dim entry = parent(name)
                If syntax.ContainsKey(parent(entry)) AndAlso syntax(parent(entry)).StartsWith("SEQUENCE OF") Then
                    ' A table column: one row per index value of the entry's first column.
                    Dim indexColumn = order.First(Function(n) parent(n) = entry)
                    Dim rows = CInt(Regex.Match(syntax(indexColumn), "\.\.(\d+)").Groups(1).Value)
                    For r = 1 To rows
                        Add(sl, name, r, tag, InitialValue(name, tag, syntax(name), r, s), writable)
                    Next
                Else
                    Add(sl, name, 0, tag, InitialValue(name, tag, syntax(name), 0, s), writable)
                End If
            Next
        Next
    End Sub

    Private Function InitialValue(name As String, tag As Byte, syn As String, row As Integer, s As Integer) As Byte()
        Select Case name
            Case "slotOID" : Return EncodeOid(Slots(row).Product)
            Case "updateMode" : Return Encoding.ASCII.GetBytes("off (14)")
            Case "updatePort" : Return Encode(UpdatePort)
        End Select
        Select Case tag
            Case 2
                If syn.Contains("{") Then Return Encode(1)
                Dim range = Regex.Match(syn, "\((-?\d+)\.\.(-?\d+)\)")
                If row > 0 Then Return Encode(row)
                If range.Success Then Return Encode(Math.Max(CInt(range.Groups(1).Value), Math.Min(0, CInt(range.Groups(2).Value))))
                Return Encode(0)
            Case &H40 : Return {127, 0, 0, 1}
            Case &H41, &H43 : Return Nothing
        End Select
        If syn.StartsWith("OCTET STRING") Then Return {0, 0, 0, 0}
        If syn.StartsWith("PhysAddress") Then Return Encoding.ASCII.GetBytes("00005E0053" & s.ToString("X2"))
        Return Encoding.ASCII.GetBytes(If(row > 0, "ch" & row, "slot " & s))
    End Function

    Private Shared Function TagOf(syn As String) As Byte
        If syn.StartsWith("INTEGER") Then Return 2
        If syn.StartsWith("DisplayString") OrElse syn.StartsWith("OCTET STRING") OrElse syn.StartsWith("PhysAddress") Then Return 4
        If syn.StartsWith("OBJECT IDENTIFIER") Then Return 6
        If syn.StartsWith("IpAddress") Then Return &H40
        If syn.StartsWith("Counter") Then Return &H41
        If syn.StartsWith("TimeTicks") Then Return &H43
        Return 0
    End Function

    Private Sub Add(sl As Slot, name As String, instance As Integer, tag As Byte, value As Byte(), writable As Boolean)
        Dim oid = Names(name).Concat({instance}).ToArray()
        sl.Objects(oid) = New Entry With {.Oid = oid, .Tag = tag, .Value = value, .Writable = writable}
    End Sub

    ' ---- SNMP v1 ----

    ''' <summary>Hands each datagram of the socket to the handler, then waits for the next one.</summary>
    Private Sub Listen(socket As UdpClient, handler As Action(Of Byte(), IPEndPoint))
        Try
            socket.BeginReceive(Sub(ar)
                                    Dim from As New IPEndPoint(IPAddress.Any, 0)
                                    Dim packet As Byte() = Nothing
                                    Try
                                        packet = socket.EndReceive(ar, from)
                                    Catch ex As ObjectDisposedException
                                        Return
                                    Catch ex As SocketException
                                    End Try
                                    Try
                                        If packet IsNot Nothing AndAlso packet.Length >= 4 Then handler(packet, from)
                                    Catch ex As Exception When TypeOf ex Is IndexOutOfRangeException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is FormatException
                                        ' Not a packet this frame understands: no answer.
                                    End Try
                                    Listen(socket, handler)
                                End Sub, Nothing)
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub Answer(packet As Byte(), from As IPEndPoint)
        Dim p = 0
        Dim message = ReadTlv(packet, p)
        p = message.Item2
        Dim version = ReadTlv(packet, p) : p = version.Item2 + version.Item3
        Dim community = ReadTlv(packet, p) : p = community.Item2 + community.Item3
        Dim communityText = Encoding.ASCII.GetString(packet, community.Item2, community.Item3)
        Dim pduTag = packet(p)
        Dim pdu = ReadTlv(packet, p) : p = pdu.Item2
        Dim requestId = ReadTlv(packet, p) : Dim requestIdBytes = packet.Skip(p).Take(requestId.Item2 + requestId.Item3 - p).ToArray()
        p = requestId.Item2 + requestId.Item3
        p = Skip(packet, p) : p = Skip(packet, p)  ' error status and index
        ' Only the first variable binding is read and answered in this stub, and any later
        ' bindings are ignored, unlike an SNMP v1 agent, which answers every binding of a request
        ' in one response.
        p = ReadTlv(packet, p).Item2                 ' binding list
        p = ReadTlv(packet, p).Item2                 ' binding
        Dim oidTlv = ReadTlv(packet, p)
        Dim oid = DecodeOid(packet, oidTlv.Item2, oidTlv.Item3)
        p = oidTlv.Item2 + oidTlv.Item3
        Dim valueTag = packet(p)
        Dim valueTlv = ReadTlv(packet, p)
        Dim value = packet.Skip(valueTlv.Item2).Take(valueTlv.Item3).ToArray()

        Dim slotNo = Convert.ToInt32(communityText.Substring(0, 1), 16)
        If version.Item3 <> 1 OrElse packet(version.Item2) <> 0 OrElse slotNo > 12 Then Return
        Dim sl = Slots(slotNo)
        If sl.Objects.Count = 0 Then Return ' an empty slot does not answer
        sl.Requests += 1UI

        Dim status = 0
        Dim replyTag As Byte = valueTag
        Dim replyValue = value
        Dim replyOid = oid
        Dim changed As Entry = Nothing
        SyncLock sl
            If pduTag = &HA1 Then
                Dim nextEntry = sl.Objects.Values.FirstOrDefault(Function(e) New OidComparer().Compare(e.Oid, oid) > 0)
                If nextEntry Is Nothing Then
                    status = 2
                Else
                    replyOid = nextEntry.Oid : replyTag = nextEntry.Tag : replyValue = CurrentValue(sl, nextEntry)
                End If
            ElseIf pduTag = &HA3 Then
                Dim e As Entry = Nothing
                If Not sl.Objects.TryGetValue(oid, e) Then
                    status = 2
                ElseIf Not e.Writable Then
                    status = 4
                ElseIf e.Tag <> valueTag Then
                    status = 3
                ElseIf Names.ContainsKey("updateMode") AndAlso oid.Take(oid.Length - 1).SequenceEqual(Names("updateMode")) Then
                    status = SetUpdateMode(e, Encoding.ASCII.GetString(value))
                    replyValue = e.Value
                    changed = e
                Else
                    e.Value = value
                    changed = e
                End If
            Else
                ' A GetRequest (0xA0) ends here with no response in this stub, unlike an SNMP v1
                ' agent, which answers GetRequest as well as GetNextRequest and SetRequest.
                Return
            End If
        End SyncLock

        Dim binding = Tlv(&H30, Tlv(6, EncodeOid(replyOid)).Concat(Tlv(replyTag, replyValue)).ToArray())
        Dim body = requestIdBytes.Concat(Tlv(2, {CByte(status)})).Concat(Tlv(2, {CByte(If(status = 0, 0, 1))})).Concat(Tlv(&H30, binding)).ToArray()
        Dim reply = Tlv(&H30, Tlv(2, {0}).Concat(Tlv(4, Encoding.ASCII.GetBytes(communityText))).Concat(Tlv(&HA2, body)).ToArray())
        Snmp.Send(reply, reply.Length, from)
        If status = 0 AndAlso changed IsNot Nothing Then SendTrap(sl, communityText, changed)
    End Sub

    Private Function SetUpdateMode(e As Entry, text As String) As Integer
        Dim n As Integer
        If Not Integer.TryParse(text.Trim(), n) OrElse n < 0 OrElse n > 14 Then Return 3
        If n > 0 AndAlso n < 13 AndAlso Slots(n).Objects.Count = 0 Then Return 3
        UpdateSlot = If(n = 0, 13, n)
        e.Value = Encoding.ASCII.GetBytes(If(UpdateSlot = 14, "off (14)", If(UpdateSlot = 13, "frame controller (13)", "slot " & n & " (" & n & ")")))
        Return 0
    End Function

    Private Function CurrentValue(sl As Slot, e As Entry) As Byte()
        If e.Tag = &H43 Then Return Encode(CLng((DateTime.Now - Started).TotalMilliseconds / 10))
        If e.Tag = &H41 Then Return Encode(sl.Requests)
        Return e.Value
    End Function

    Private Sub SendTrap(sl As Slot, community As String, changed As Entry)
        Dim productName = Names.First(Function(kv) kv.Value.SequenceEqual(sl.Product)).Key
        Dim number As Integer
        If Not TrapNumbers.TryGetValue(productName, number) Then Return
        Dim bindings As New List(Of Byte)
        For Each e In {sl.Objects(Names("sysObjectID").Concat({0}).ToArray()), sl.Objects(Names("sysName").Concat({0}).ToArray()), changed}
            bindings.AddRange(Tlv(&H30, Tlv(6, EncodeOid(e.Oid)).Concat(Tlv(e.Tag, CurrentValue(sl, e))).ToArray()))
        Next
        Dim pdu = Tlv(6, EncodeOid(sl.Product)).Concat(Tlv(&H40, {127, 0, 0, 1})).Concat(Tlv(2, {6})).Concat(Tlv(2, Encode(number))) _
            .Concat(Tlv(&H43, Encode(CLng((DateTime.Now - Started).TotalMilliseconds / 10)))).Concat(Tlv(&H30, bindings.ToArray())).ToArray()
        Dim trap = Tlv(&H30, Tlv(2, {0}).Concat(Tlv(4, Encoding.ASCII.GetBytes(community))).Concat(Tlv(&HA4, pdu)).ToArray())
        Using sender As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            sender.Send(trap, trap.Length, New IPEndPoint(IPAddress.Loopback, TrapPort))
        End Using
    End Sub

    ' ---- The update responder (TFTP-style) of the module in update mode ----

    Private Sub Respond(packet As Byte(), from As IPEndPoint)
        If UpdateSlot = 14 Then
            TftpSend(ErrorPacket(&H20, "no module is in update mode"), from)
            Return
        End If
        Dim sl = Slots(If(UpdateSlot = 13, 0, UpdateSlot))
        Select Case packet(1)
            Case 1
                Dim command = Encoding.ASCII.GetString(packet, 2, Array.IndexOf(packet, CByte(0), 2) - 2)
                Select Case command
                    Case "currentBoot"
                        TftpSend(If(sl.Temporary, ErrorPacket(&H14, "running on temporary program"), ErrorPacket(&H13, "running on default program")), from)
                    Case "verifyBin"
                        ' The frame controller's program carries the noAgent identifier, as frmUpload checks it.
                        Dim id = EncodeOid(If(UpdateSlot = 13, Names("noAgent"), sl.Product))
                        sl.Verified = sl.Upload IsNot Nothing AndAlso sl.Upload.Length > id.Length AndAlso sl.Upload(0) = id.Length AndAlso sl.Upload.Skip(1).Take(id.Length).SequenceEqual(id)
                        TftpSend(If(sl.Verified, ErrorPacket(&H12, "upload verified"), ErrorPacket(&H21, "the upload is not a program for this module")), from)
                    Case "burnBoot"
                        If sl.Verified Then
                            sl.Verified = False
                            TftpSend(ErrorPacket(&H11, "program copied to default area"), from)
                        Else
                            TftpSend(ErrorPacket(&H22, "no verified upload to copy"), from)
                        End If
                    Case "reconfig"
                        sl.Temporary = Not sl.Temporary AndAlso sl.Verified
                        TftpSend(If(sl.Temporary, ErrorPacket(&H14, "running on temporary program"), ErrorPacket(&H13, "running on default program")), from)
                    Case Else
                        TftpSend(ErrorPacket(&H23, "unknown command " & command), from)
                End Select
            Case 2
                sl.Upload = {} : sl.Verified = False : TftpLast = 0
                TftpSend({0, 4, 0, 0}, from)
            Case 3
                Dim block = packet(2) * 256 + packet(3)
                If block = LoseDataBlock Then
                    LoseDataBlock = 0
                    TftpSend({0, 4, CByte(TftpLast \ 256), CByte(TftpLast Mod 256)}, from)
                    Return
                End If
                If block = TftpLast + 1 Then
                    sl.Upload = sl.Upload.Concat(packet.Skip(4)).ToArray()
                    TftpLast = block
                End If
                TftpSend({0, 4, packet(2), packet(3)}, from)
        End Select
    End Sub

    Private Shared Function ErrorPacket(code As Byte, text As String) As Byte()
        Return New Byte() {0, 5, 0, code}.Concat(Encoding.ASCII.GetBytes(text)).Concat({CByte(0)}).ToArray()
    End Function

    Private Sub TftpSend(packet As Byte(), target As IPEndPoint)
        Tftp.Send(packet, packet.Length, target)
    End Sub

    ' ---- BER ----

    ''' <summary>The element at p: (tag, start of its value, length of its value).</summary>
    Private Shared Function ReadTlv(b As Byte(), p As Integer) As Tuple(Of Byte, Integer, Integer)
        Dim length As Integer = b(p + 1)
        Dim start = p + 2
        If length > &H80 Then
            Dim count = length - &H80
            length = 0
            For i = 0 To count - 1
                length = length * 256 + b(start + i)
            Next
            start += count
        End If
        If start + length > b.Length Then Throw New ArgumentException("length past the end")
        Return Tuple.Create(b(p), start, length)
    End Function

    Private Shared Function Skip(b As Byte(), p As Integer) As Integer
        Dim t = ReadTlv(b, p)
        Return t.Item2 + t.Item3
    End Function

    Private Shared Function Tlv(tag As Byte, value As Byte()) As Byte()
        Dim head As New List(Of Byte) From {tag}
        If value.Length < &H80 Then
            head.Add(CByte(value.Length))
        ElseIf value.Length < &H100 Then
            head.AddRange({&H81, CByte(value.Length)})
        Else
            head.AddRange({&H82, CByte(value.Length \ 256), CByte(value.Length Mod 256)})
        End If
        Return head.Concat(value).ToArray()
    End Function

    ''' <summary>Big-endian two's complement in the fewest bytes; an unsigned value passed as Long keeps its leading 0.</summary>
    Private Shared Function Encode(n As Long) As Byte()
        Dim bytes As New List(Of Byte)(BitConverter.GetBytes(n).Reverse())
        While bytes.Count > 1 AndAlso ((bytes(0) = 0 AndAlso bytes(1) < &H80) OrElse (bytes(0) = &HFF AndAlso bytes(1) >= &H80))
            bytes.RemoveAt(0)
        End While
        Return bytes.ToArray()
    End Function

    Private Shared Function Decode(b As Byte()) As Integer
        Dim n = If(b.Length > 0 AndAlso b(0) >= &H80, -1, 0)
        For Each x In b
            n = (n << 8) Or x
        Next
        Return n
    End Function

    Private Shared Function EncodeOid(oid As Integer()) As Byte()
        Dim bytes As New List(Of Byte) From {CByte(oid(0) * 40 + oid(1))}
        For Each n In oid.Skip(2)
            Dim part As New List(Of Byte) From {CByte(n And &H7F)}
            n >>= 7
            While n > 0
                part.Insert(0, CByte((n And &H7F) Or &H80))
                n >>= 7
            End While
            bytes.AddRange(part)
        Next
        Return bytes.ToArray()
    End Function

    Private Shared Function DecodeOid(b As Byte(), start As Integer, length As Integer) As Integer()
        Dim oid As New List(Of Integer) From {b(start) \ 40, b(start) Mod 40}
        Dim n = 0
        For i = start + 1 To start + length - 1
            n = (n << 7) Or (b(i) And &H7F)
            If b(i) < &H80 Then oid.Add(n) : n = 0
        Next
        Return oid.ToArray()
    End Function
End Class
