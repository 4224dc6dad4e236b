Imports System.Net ' Internet connectivity
Imports System.Net.Sockets ' Internet sockets

Friend Class frmMain
    '==================================================================
    ' Title:	Main application form & code
    '==================================================================

    Private sRawData As String 'raw data for file

    Dim iRxProcOID(24) As Integer
    Dim iRxOID() As Short
    Dim iMibSlotIndex As Integer
    Dim iMibSlotNumberIndex As Short
    Dim iMibProductsIndex As Short
    Dim iRequestId As Short = 0
    Dim iLastRequest As Short
    Dim iTxInstance As Short
    Dim sFrame As String
    Dim sRxRootKey As String
    Dim iRxIndex As Short
    Dim iRxMibStart As Short
    Dim iRetryCount As Short

    Dim iCountdown As Short

    Dim lMouseX, lMouseY As Integer

    Dim BerResult() As Byte

    '-------- FORM DECLARATION SECTION --------

    Dim IPv4Address As String

    ' UDP/Trap values returned
    Public iStats(9) As System.UInt32

    Private udpReceived() As Byte
    Private MyUdpClient As System.Net.Sockets.UdpClient

    Dim RemoteEndPoint As Net.IPEndPoint = New Net.IPEndPoint(0, 0)

    Private iTrapNo As Integer = 0

    Private udpRxTrap() As Byte
    ' Trap socket
    Private MyTrapClient As System.Net.Sockets.UdpClient
    Private TrapEndPoint As New System.Net.IPEndPoint(Net.IPAddress.Any, 0)

    Private IsClosing As Boolean = False
    Dim PollTime As Integer = 5
    Public UpdateTime As Integer = 10
    Public iNumFramesMax As Integer = 9

    Private Sub frmMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Click

    End Sub

    ' Procedure: lvwTrapsView_SetUp()
    ' Function: Creates the headings of the listview for traps reporting
    ' Used By: Form_Load()
    ' ----------------------------------------------------------------
    Private Sub lvwTrapsView_SetUp()

        With lvwTrapsView
            .Clear()     ' Ensure view is cleared at start of procedure

            .View = View.Details  ' listview view is in details mode

            .LabelEdit = False ' label editing is OFF

            .AllowColumnReorder = False ' column re-ordering is OFF

            .CheckBoxes = True ' checkboxes to mark an entry

            .FullRowSelect = True ' row selection is ON

            .GridLines = True ' display grid lines

            .HideSelection = True ' the selection is hidden when the list does not have focus

            ' Nothing happens on a click on a heading.
            .HeaderStyle = ColumnHeaderStyle.Nonclickable

            .Width = 718
            .Left = (Me.Width - .Width) / 2

            .ForeColor = System.Drawing.Color.Red

            'Create the Column Headings
            Dim cchheader1 As New ColumnHeader
            Dim cchheader2 As New ColumnHeader
            Dim cchheader3 As New ColumnHeader
            Dim cchheader4 As New ColumnHeader
            Dim cchheader5 As New ColumnHeader
            Dim cchheader6 As New ColumnHeader
            Dim cchheader7 As New ColumnHeader

            ' 7 column headers for 7 columns

            cchheader1.Text = "Ack   Date/Time"
            cchheader1.Width = 140

            cchheader2.Text = "Frame"
            cchheader2.Width = 90

            cchheader3.Text = "Slot"
            cchheader3.Width = 30

            cchheader4.Text = "TrapName"
            cchheader4.Width = 140

            cchheader5.Text = "sysObjectID"
            cchheader5.Width = 100

            cchheader6.Text = "SysName"
            cchheader6.Width = 140

            cchheader7.Text = "No."
            cchheader7.Width = 60

            .Columns.Add(cchheader1)
            .Columns.Add(cchheader2)
            .Columns.Add(cchheader3)
            .Columns.Add(cchheader4)
            .Columns.Add(cchheader5)
            .Columns.Add(cchheader6)
            .Columns.Add(cchheader7)
        End With
    End Sub

    ' Procedure: Form_Load
    ' Procedure Type: Set up form
    ' Purpose: Load the mib files, read the options and set up the tree and the menus.
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Misc
        Dim NewObj As Object
        Dim iPos As Integer

        'Used to identify the IP address of this computer
        Dim host As System.Net.IPHostEntry

        Dim iOptionNum As Short ' Loop variable
        Dim iCnt As Short ' Loop variable
        Dim iNumLine As Short ' Loop variable

        ' Stat menu items & helpers
        Dim mnuStatItem1 As ToolStripMenuItem
        Dim mnuStatSeparator As ToolStripSeparator
        Dim fontStats As System.Drawing.Font

        ' Poll menu items
        Dim mnuPollItem1 As ToolStripMenuItem

        ' Traps menu items & helper
        Dim mnuTrapsItem1 As ToolStripMenuItem
        Dim mnuTrapsItem2 As ToolStripMenuItem
        Dim mnuTrapsSeparator As ToolStripSeparator

        ReDim MibData(9)

        ' Setup the mib
        initMibData()

        ' Include only the mib files which are in the <appdir>\mibs directory

        Dim dirArray(0) As String ' dynamic array to hold the names of the mib files in the mib directory

        Dim chrMibFileString As String

        Dim iNumFiles As Short ' counter for number of files in the mibs directory

        iNumFiles = 0

        dirArray(0) = Dir(My.Application.Info.DirectoryPath & "\Mibs\*.my", FileAttribute.Normal)

        ' Nothing more is set up when no mib files are present
        If dirArray(0) = "" Then GoTo NoFileHandling

        chrMibFileString = Dir()
        While chrMibFileString <> ""
            iNumFiles = iNumFiles + 1

            'every time this loop iterates, expand the size of the array by one.
            'and issue a dir command to keep searching

            ReDim Preserve dirArray(iNumFiles)
            dirArray(iNumFiles) = chrMibFileString

            chrMibFileString = Dir()
        End While

        ' The main mib is always processed first
        FileOpen(1, My.Application.Info.DirectoryPath & "\Mibs\FENROVIO-MIB.my", OpenMode.Binary, OpenAccess.Read)
        sRawData = New String(" "c, LOF(1) + 1)
        FileGet(1, sRawData)
        FileClose(1)
        iTotOidPos = 9
        Call ProcMibs()

        For iNumLine = 0 To UBound(dirArray)
            If dirArray(iNumLine) <> "FENROVIO-MIB.my" Then

                FileOpen(1, My.Application.Info.DirectoryPath & "\Mibs\" & dirArray(iNumLine), OpenMode.Binary, OpenAccess.Read)

                sRawData = New String(" "c, LOF(1) + 1)
                FileGet(1, sRawData)
                FileClose(1)

                iTotOidPos = iOidPos + iTotOidPos

                Call ProcMibs()

            End If
        Next iNumLine

        ' Setup the default transmission id

        ReDim iRxOID(24)

        For iNumLine = 0 To MibData(1).mtiOID(0)

            iRxOID(iNumLine) = MibData(1).mtiOID(iNumLine)

        Next iNumLine

        ' Timers have to setup.
        Call Timers_SetUp()

        ' Size the tree to the screen
        Tree1.Width = Me.Width - 26
        Tree1.Height = Me.Height - 104

        With Tree1
            ' Add the image list for the icons
            .ImageList = ImageList1
            .Sorted = False

            iTxInstance = 0

            ' Adjust the window style of the tree view
            iPos = GetWindowLong(Tree1.Handle, GWL_STYLE)

            SetWindowLong(Tree1.Handle, GWL_STYLE, iPos Or TVS_NOTOOLTIPS)

        End With

        ' Read the frames from the configuration file
        ReadOptions()

        ' If the list is empty, then create the options with default values
        If Len(Options(0, 0)) < 1 Then

            Options(0, 0) = "192.168.0.100"
            Options(0, 1) = "Frame 1"
            Options(0, 2) = "0@public"
            Options(0, 3) = "161"

        End If

        For iOptionNum = 0 To UBound(Options)
            ' Add lines to the treeview if an address exists
            If Len(Options(iOptionNum, 0)) Then
                With Tree1.Nodes.Add(Chr(Asc("A") + iOptionNum) & "00-0", Options(iOptionNum, 1), "6k", "7k")
                    ' Set text color
                    .ForeColor = System.Drawing.Color.Red
                End With ' Root branch under which all other details will be added.
            End If
        Next iOptionNum

        ' Populate the programs IP address, community & port settings (as a default)
        txtRxIP.Text = Options(0, 0)

        txtRxCommunity.Text = Options(0, 2)
        txtRxPort.Text = Options(0, 3)

        ' Products Index
        For Me.iMibProductsIndex = 1 To UBound(MibData)
            If MibData(iMibProductsIndex).mtsName = "fenrovioProducts" Then Exit For
        Next

        ' Set up the asssociated values
        For Me.iMibSlotIndex = 1 To UBound(MibData)
            If MibData(iMibSlotIndex).mtsName = "slotOID" Then Exit For
        Next

        sMibSlotOidIndex = CStr(iMibSlotIndex)

        For Me.iMibSlotNumberIndex = 1 To UBound(MibData)
            If MibData(iMibSlotNumberIndex).mtsName = "slotNumber" Then Exit For
        Next

        For iMibUpdateIndex = 1 To UBound(MibData)
            If MibData(iMibUpdateIndex).mtsName = "updateMode" Then Exit For
        Next iMibUpdateIndex

        ' Get the local IP address for message direction

        host = Net.Dns.GetHostEntry("")
        For Each NewObj In host.AddressList
            If NewObj.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                IPv4Address = NewObj.ToString

                Exit For
            End If
        Next NewObj

        ' Add About items
        mnuAbout.DropDownItems.Add(My.Application.Info.CompanyName)

        mnuAbout.DropDownItems.Add(My.Application.Info.ProductName)

        mnuAbout.DropDownItems.Add(My.Application.Info.AssemblyName)

        mnuAbout.DropDownItems.Add(My.Application.Info.DirectoryPath)

        mnuAbout.DropDownItems.Add("Version " & My.Application.Info.Version.Major & ":" & My.Application.Info.Version.Minor & ":" & My.Application.Info.Version.Revision)

        mnuAbout.DropDownItems.Add("Local IP is  " & IPv4Address)

        ' Set up Stats Menu

        ' Create the small font
        fontStats = New System.Drawing.Font("Lucida Console", 9, FontStyle.Regular)

        ' Create the menu items
        mnuStatItem1 = New ToolStripMenuItem("tooBig      : ")
        mnuStatSeparator = New ToolStripSeparator

        ' Add the items to the stats menu
        mnuStat.DropDownItems.Add(mnuStatItem1)
        mnuStat.DropDownItems.Add("noSuchName : ")
        mnuStat.DropDownItems.Add("badValue   : ")
        mnuStat.DropDownItems.Add("readOnly   : ")
        mnuStat.DropDownItems.Add("genErr     : ")
        mnuStat.DropDownItems.Add("Packets    : ")
        mnuStat.DropDownItems.Add("Retries    : ")
        mnuStat.DropDownItems.Add("Failures   : ")
        mnuStat.DropDownItems.Add("Traps      : ")
        mnuStat.DropDownItems.Add("Upload Retries : ")
        mnuStat.DropDownItems.Add(mnuStatSeparator)
        mnuStat.DropDownItems.Add("Reset")

        AddHandler CType(mnuStat.DropDownItems(11), ToolStripMenuItem).Click, AddressOf mnuStatReset

        AddHandler mnuStat.Click, AddressOf mnuStatClick

        For iCnt = 0 To mnuStat.DropDownItems.Count - 1
            mnuStat.DropDownItems(iCnt).Font = fontStats
        Next iCnt

        ' Add poll menu items

        mnuPollItem1 = New ToolStripMenuItem("Poll Selected Node")

        mnuPoll.DropDownItems.Add(mnuPollItem1)
        mnuPoll.DropDownItems.Add("Stop Polling")
        mnuPoll.DropDownItems(1).Enabled = False

        AddHandler CType(mnuPoll.DropDownItems(0), ToolStripMenuItem).Click, AddressOf mnuPollStart
        AddHandler CType(mnuPoll.DropDownItems(1), ToolStripMenuItem).Click, AddressOf mnuPollStop

        ' Add traps menu items

        mnuTrapsItem1 = New ToolStripMenuItem("Turn On Traps")
        mnuTrapsItem2 = New ToolStripMenuItem("Delete All Traps")

        mnuTrapsSeparator = New ToolStripSeparator

        mnuTraps.DropDownItems.Add(mnuTrapsItem1)
        mnuTraps.DropDownItems.Add(mnuTrapsSeparator)
        mnuTraps.DropDownItems.Add("Delete Ack'd Traps")
        mnuTraps.DropDownItems.Add(mnuTrapsItem2)
        mnuTrapsItem2.DropDownItems.Add("Confirm")

        mnuTraps.DropDownItems.Add("Trap Types Listing")
        AddHandler CType(mnuTrapsItem2.DropDownItems.Item(0), ToolStripMenuItem).Click, AddressOf mnuTrapsConfirm

        AddHandler CType(mnuTraps.DropDownItems(2), ToolStripMenuItem).Click, AddressOf mnuTrapsDelAckd

        AddHandler CType(mnuTraps.DropDownItems(0), ToolStripMenuItem).Click, AddressOf mnuTrapsOn

        AddHandler CType(mnuTraps.DropDownItems(4), ToolStripMenuItem).Click, AddressOf My.Forms.frmShowTrapDetails.ShowDialog

        ' Get the trap screen set up now

        Call lvwTrapsView_SetUp()

NoFileHandling:
    End Sub

    ' Procedure: Form_Resize
    ' Procedure Type: Set up form
    ' Purpose: Resize the TreeView and ListView objects so that they occupy all of the available space
    Private Sub frmMain_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize

        ' If minimised - quit
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub

        With Tree1
            .Width = Me.Width - 26

            If Not lvwTrapsView.Visible Then
                .Height = Me.Height - 104
            Else
                .Height = Me.Height - 104 - lvwTrapsView.Height
            End If

            lvwTrapsView.Top = .Top + .Height
            lvwTrapsView.Left = (Me.Width - lvwTrapsView.Width) / 2
        End With

    End Sub

    Private Sub frmMain_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim dirArray(0) As String

        ' Set up the UDP socket
        Try
            MyUdpClient = New System.Net.Sockets.UdpClient(16557) 'Set up UDP listener for Browse Client
            MyUdpClient.BeginReceive(AddressOf UdpHandling, 0)
        Catch General As Exception
            MsgBox(("Port 16557 is already in use on this computer : " & General.Message), MsgBoxStyle.Information, " Port In Use")
        End Try

        ' Check the Mibs directory
        dirArray(0) = Dir(My.Application.Info.DirectoryPath & "\Mibs\*.my", FileAttribute.Normal)

        If dirArray(0) = "" Then
            MsgBox("Directory \Mibs does not exist or there are no Mib files in it. Exiting program")
            Me.Close()
        End If

    End Sub

    ' Process the raw text of a mib file into the mib and trap definitions
    Private Sub ProcMibs()
        Dim sRawDataNoLineFeeds() As Char
        Dim iCount As Short
        Dim i As Short
        Dim oTempOid() As ObjectType
        Dim lp As Short
        Dim linepointer As Short
        Dim j As Short
        Dim p As Short
        Dim k As Short
        Dim p2 As Short
        Dim k2 As Short
        Dim sTempOidName As String
        Dim sTempOidNameParent As String
        Dim sTempOidLine As String
        Dim sTempOidDescription As String

        Dim iNoLineFeedCount As Short
        Dim n As Short

        iNoLineFeedCount = 0

        ReDim oTempOid(200)

        ' Remove the tabs -
        sRawData = sRawData.Replace(vbTab, " ")
        ' End every line with CR LF and the text with a blank line, as the searches below expect
        sRawData = sRawData.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf) & vbCrLf & vbCrLf

        ReDim sRawDataNoLineFeeds(sRawData.Length - 1)

        ' Shift the input data over to another array, leaving out the spaces which directly follow a line feed.

        For lp = 0 To sRawData.Length - 1
            If Not (n = 10) Or Not (sRawData(lp) = " "c) Then

                sRawDataNoLineFeeds(iNoLineFeedCount) = sRawData(lp)
                iNoLineFeedCount = iNoLineFeedCount + 1

                ' Remember the previous character
                n = Asc(sRawData(lp))

            End If
        Next lp

        ReDim Preserve sRawDataNoLineFeeds(iNoLineFeedCount)
        sRawData = New String(sRawDataNoLineFeeds)

        ' If IMPORTS is in the file, then blank out the section - but keep the file position data the same

        p = 0
        k = 0
        p = InStr(1, sRawData, "IMPORTS") ' Find occurance position
        If p <> 0 Then
            k = InStr(p, sRawData, ";")
            Mid(sRawData, p, k - p + 1) = Space(k - p + 1)
        End If

        ' Search the document for objects
        p = 0
        iOidPos = 0
        Do While InStr(p + 1, sRawData, " OBJECT") <> 0
            iOidPos = iOidPos + 1
            p = InStr(p + 1, sRawData, " OBJECT")
            k = p - 1
            ' Step back to the start of the OID name
            Do While Asc(Mid(sRawData, k, 1)) > 33
                k = k - 1
            Loop
            k = k + 1
            oTempOid(iOidPos).otiStart = k
            p = InStr(k, sRawData, vbCrLf & vbCrLf)
            oTempOid(iOidPos).otiFinish = p
        Loop

        ReDim Preserve MibData(iOidPos + iTotOidPos)

        ' Initialise each new entry
        For lp = iTotOidPos + 1 To iOidPos + iTotOidPos
            MibData(lp).Initialize()
        Next lp

        ' Process every object defined in the MIB
        For lp = 1 + iTotOidPos To iOidPos + iTotOidPos
            sTempOidLine = Mid(sRawData, oTempOid(lp - iTotOidPos).otiStart, oTempOid(lp - iTotOidPos).otiFinish - oTempOid(lp - iTotOidPos).otiStart)

            ' Record the name of the OID
            p = InStr(1, sTempOidLine, " ")
            MibData(lp).mtsName = Mid(sTempOidLine, 1, p - 1)

            ' Get the name of the parent OID
            i = InStrRev(sTempOidLine, "{")
            k = InStr(i + 2, sTempOidLine, " ")

            sTempOidNameParent = Trim(Mid(sTempOidLine, i + 1, k - (i + 1)))

            j = 0
            ' Search for the parent in the current mib
            For linepointer = iTotOidPos To iOidPos + iTotOidPos

                If sTempOidNameParent = MibData(linepointer).mtsName Then
                    j = 1
                    Exit For

                End If

            Next linepointer

            ' If the parent was not found in the current mib, search all of the records
            If j = 0 Then
                For linepointer = 0 To iOidPos + iTotOidPos
                    If sTempOidNameParent = MibData(linepointer).mtsName Then
                        j = 1
                        Exit For

                    End If

                Next linepointer

            End If

            ' When the parent is found the child inherits its full OID plus its own sub identifier.
            If j = 1 Then

                For iCount = 0 To MibData(linepointer).mtiOID(0)
                    MibData(lp).mtiOID(iCount) = MibData(linepointer).mtiOID(iCount)
                Next iCount

                ' Add the final sub identifier to the child object.
                MibData(lp).mtiOID(iCount) = Val(Mid(sTempOidLine, k))

                ' Assign the array length to the new OID
                MibData(lp).mtiOID(0) = iCount

            End If

            If Mid(sTempOidLine, p + 1, 17) = "OBJECT IDENTIFIER" Then
                MibData(lp).mtiSyntax = tSmiSyntax.smiOID
                MibData(lp).mtsAccess = ctsNoAccess
            Else
                ' Populate the syntax tag
                If InStr(1, sTempOidLine, "INTEGER", CompareMethod.Text) Then
                    MibData(lp).mtiSyntax = tSmiSyntax.smiINT
                ElseIf InStr(1, sTempOidLine, "SEQUENCE", CompareMethod.Text) Then
                    MibData(lp).mtiSyntax = tSmiSyntax.smiSEQ
                ElseIf InStr(1, sTempOidLine, "DisplayString", CompareMethod.Text) Then
                    MibData(lp).mtiSyntax = tSmiSyntax.smiSTR
                ElseIf InStr(1, sTempOidLine, "OCTET STRING", CompareMethod.Text) Then
                    MibData(lp).mtiSyntax = tSmiSyntax.smiOCTETSTR
                ElseIf InStr(1, sTempOidLine, "OBJECT IDENTIFIER", CompareMethod.Text) Then
                    MibData(lp).mtiSyntax = tSmiSyntax.smiOID
                ElseIf InStr(1, sTempOidLine, "TimeTicks", CompareMethod.Text) Then
                    MibData(lp).mtiSyntax = tSmiSyntax.smiTIMETICKS
                ElseIf InStr(1, sTempOidLine, "IpAddress", CompareMethod.Text) Then
                    MibData(lp).mtiSyntax = tSmiSyntax.smiIPADDRESS
                ElseIf InStr(1, sTempOidLine, "Counter", CompareMethod.Text) Then
                    MibData(lp).mtiSyntax = tSmiSyntax.smiCOUNTER
                ElseIf InStr(1, sTempOidLine, "PhysAddress", CompareMethod.Text) Then
                    MibData(lp).mtiSyntax = tSmiSyntax.smiPHYSICAL

                End If

                ' Record the access type

                p = InStr(1, sTempOidLine, "ACCESS ", CompareMethod.Text)
                If p Then
                    p = p + 7
                    If InStr(p, sTempOidLine, "read-only") Then
                        MibData(lp).mtsAccess = ctsReadOnly
                    ElseIf InStr(p, sTempOidLine, "read-write") Then
                        MibData(lp).mtsAccess = ctsReadWrite
                    ElseIf InStr(p, sTempOidLine, "write-only") Then
                        MibData(lp).mtsAccess = ctsWriteOnly
                    Else
                        MibData(lp).mtsAccess = ctsNoAccess
                    End If
                End If

                ' Extract the description - look for the DESCRIPTION heading

                p = InStr(1, sTempOidLine, "DESCRIPTION")
                If p Then
                    p = InStr(1, sTempOidLine, Chr(34))
                    p2 = InStr(p + 1, sTempOidLine, Chr(34))
                    sTempOidDescription = Mid(sTempOidLine, p + 1, p2 - (p + 1))

                    ' The description is held on one line
                    MibData(lp).mtsDescription = sTempOidDescription.Replace(vbCrLf, " ")

                End If

                ' Extract the enumerators
                If MibData(lp).mtiSyntax = tSmiSyntax.smiINT Then
                    p = InStr(1, sTempOidLine, "INTEGER")
                    p2 = InStr(p, sTempOidLine, "ACCESS")

                    If InStr(1, Mid(sTempOidLine, p, p2 - p), "{") Then
                        MibData(lp).mtiSyntax = tSmiSyntax.smiENUM

                        ' Get all text within the bracketed section { }.
                        p = InStr(1, sTempOidLine, "{")
                        p2 = InStr(1, sTempOidLine, "}")
                        MibData(lp).mtsEnum = Mid(sTempOidLine, p + 1, (p2 - p) - 1)

                    End If

                End If

            End If
            ' Next Objects Of the MIB until all are processed

        Next lp

        ' Now extract all of the objects with the command TRAP-TYPE.
        p = 0
        k = 1
        k2 = 0

        Do While InStr(k, sRawData, " TRAP-TYPE") <> 0
            iTrapPos = iTrapPos + 1

            ReDim Preserve TrapData(iTrapPos)

            p = InStr(k, sRawData, " TRAP-TYPE")
            p = p - 1

            k = p - 1

            Do While Asc(Mid(sRawData, k, 1)) > 33
                k = k - 1
            Loop

            k = k + 1

            ' k2 is the end of the trap definition

            k2 = InStr(k, sRawData, "::=")
            k2 = InStr(k2, sRawData, vbCrLf)

            ' Trap Name
            TrapData(iTrapPos).ttsName = Mid(sRawData, k, p - k + 1)

            ' Pull the raw trap data from the file into a string
            sTempOidLine = Mid(sRawData, k, (k2 - k) + 1)

            ' Get the Enterprise
            TrapData(iTrapPos).ttiEnterprise = 0

            If InStr(1, sTempOidLine, "ENTERPRISE") Then
                p2 = InStr(1, sTempOidLine, "ENTERPRISE ")
                p2 = p2 + 11

                i = p2
                For lp = p2 To Len(sTempOidLine)
                    If (Asc(Mid(sTempOidLine, lp, 1)) <= 33) Then
                        i = lp
                        Exit For

                    End If

                Next lp

                sTempOidName = Mid(sTempOidLine, p2, i - p2)

                ' Now find which Mib object this belongs to.
                TrapData(iTrapPos).ttiEnterprise = 0
                For lp = 1 To UBound(MibData)
                    If MibData(lp).mtsName = sTempOidName Then
                        TrapData(iTrapPos).ttiEnterprise = lp
                        Exit For

                    End If

                Next lp

            End If

            ' Retrieve the variables bound to the trap
            If InStr(1, sTempOidLine, "{") Then
                p2 = InStr(1, sTempOidLine, "{")
                i = InStr(p2, sTempOidLine, "}")
                TrapData(iTrapPos).ttsVariables = Mid(sTempOidLine, p2 + 1, (i - p2) - 1)

            End If

            ' Extract Trap Description Data from File
            If InStr(1, sTempOidLine, "DESCRIPTION") Then
                p2 = InStr(1, sTempOidLine, Chr(34))
                i = InStr(p2 + 1, sTempOidLine, Chr(34))
                sTempOidDescription = Mid(sTempOidLine, p2 + 1, (i - p2) - 1)
                ' Remove carriage returns
                TrapData(iTrapPos).ttsDescription = sTempOidDescription.Replace(vbCrLf, " ")

            End If

            ' Get the Trap Number
            p2 = InStr(i, sTempOidLine, "::=")
            TrapData(iTrapPos).ttiNumber = Val(Mid(sTempOidLine, p2 + 3))
            ' Set up pointer to read the next trap
            k = k2 + 2

        Loop

    End Sub

    Private Sub Trap_DataArrival()

        Dim iIndex As Short
        Dim iInstance As Short
        Dim isTrap As Boolean
        Dim iTrapIdx As Short
        Dim iBerPointer As Short = 4
        Dim iNext As Short
        Dim iValBerLen As Short
        Dim iRxTrapIndex() As Integer
        Dim lvwTrapsItem As System.Windows.Forms.ListViewItem
        Dim iEnterprise As Integer
        Dim iSpecificNo As Integer

        Dim sDateTime As String
        Dim RxSource As String
        Dim sSlot As String
        Dim RxTrapNo As String
        Dim sSysObjectId As String
        Dim sSysName As String
        Dim sTrapNo As String
        Dim sLstDat As String
        Dim sCommunity As String
        Dim sValue As String = ""

        isTrap = False

        ReDim iRxTrapIndex(24)

        ' A trap whose lengths and offsets do not fit the received data is discarded
        Try

        ' Ignore oversized messages
        If udpRxTrap.Length <= 1024 Then

            Select Case udpRxTrap(1)
                Case &H82S
                    iBerPointer = 6
                Case &H81S
                    iBerPointer = 5
            End Select

            ' Only the expected version is processed
            If udpRxTrap(iBerPointer) = &H0 Then
                iBerPointer = iBerPointer + 2

                ' Community string
                sCommunity = System.Text.Encoding.ASCII.GetString(udpRxTrap, iBerPointer + 1, udpRxTrap(iBerPointer))

                ' Correct for frame number not having frame designator to start with -
                If sCommunity.Chars(1) <> "@"c Then sCommunity = "0@" & sCommunity

                ' Check that the community belongs to a configured frame
                For iNext = 0 To UBound(Options)
                    If Len(Options(iNext, 2)) > 2 Then
                        If String.Compare(Options(iNext, 2), 1, sCommunity, 1, 64, True) = 0 Then
                            isTrap = True

                            Exit For

                        End If

                    End If
                Next iNext

                If isTrap Then

                    sDateTime = Format(Date.Now(), "dd/MM/yyyy hh:mm:ss")

                    ' Slot identifier from the community prefix
                    sSlot = sCommunity(0)
                    Select Case sCommunity(0)
                        Case "A"c
                            sSlot = "10"
                        Case "B"c
                            sSlot = "11"
                        Case "C"c
                            sSlot = "12"
                    End Select

                    ' Step over the community into the trap PDU
                    iBerPointer = iBerPointer + udpRxTrap(iBerPointer) + 2
                    Select Case udpRxTrap(iBerPointer)
                        Case &H82S
                            iBerPointer = iBerPointer + 4
                        Case &H81S
                            iBerPointer = iBerPointer + 3
                        Case Else
                            iBerPointer = iBerPointer + 2
                    End Select

                    ' Enterprise OID
                    BerToOID(iBerPointer, udpRxTrap, iRxTrapIndex)

                    iEnterprise = 0
                    For iNext = 0 To UBound(MibData)
                        For iValBerLen = 0 To iRxTrapIndex(0)
                            If iRxTrapIndex(iValBerLen) <> MibData(iNext).mtiOID(iValBerLen) Then Exit For
                        Next iValBerLen
                        If iValBerLen = iRxTrapIndex(0) + 1 Then
                            iEnterprise = iNext
                            Exit For
                        End If
                    Next iNext

                    ' Agent address
                    iBerPointer = iBerPointer + udpRxTrap(iBerPointer) + 2
                    RxSource = CStr(udpRxTrap(iBerPointer + 1))
                    For iNext = iBerPointer + 2 To iBerPointer + udpRxTrap(iBerPointer)
                        RxSource = RxSource & "." & CStr(udpRxTrap(iNext))
                    Next iNext

                    ' Show the frame name where the address is known
                    For iNext = 0 To UBound(Options)
                        If RxSource = Options(iNext, 0) And Not (Len(Options(iNext, 1)) = 0) Then
                            RxSource = Options(iNext, 1)
                            Exit For
                        End If
                    Next iNext

                    ' Specific trap number
                    iBerPointer = iBerPointer + udpRxTrap(iBerPointer) + 5
                    iSpecificNo = BERtoSInt(iBerPointer, udpRxTrap)
                    RxTrapNo = CStr(iSpecificNo)

                    For iTrapIdx = 1 To UBound(TrapData)
                        If TrapData(iTrapIdx).ttiNumber = iSpecificNo And TrapData(iTrapIdx).ttiEnterprise = iEnterprise Then
                            Exit For
                        End If
                    Next iTrapIdx

                    If iTrapIdx <= UBound(TrapData) Then
                        RxTrapNo = TrapData(iTrapIdx).ttsName
                    End If

                    ' Step over the trap number and the time stamp into the variable bindings
                    iBerPointer = iBerPointer + udpRxTrap(iBerPointer) + 2
                    iBerPointer = iBerPointer + udpRxTrap(iBerPointer) + 2
                    Select Case udpRxTrap(iBerPointer)
                        Case &H82S
                            iBerPointer = iBerPointer + 3
                        Case &H81S
                            iBerPointer = iBerPointer + 2
                        Case Else
                            iBerPointer = iBerPointer + 1
                    End Select

                    iStats(8) = (iStats(8) + 1) Mod 65536.0
                    iTrapNo = (iTrapNo + 1) Mod 65536.0

                    sSysObjectId = ""
                    sSysName = ""
                    sTrapNo = CStr(iTrapNo)
                    sLstDat = ""

                    Do While (iBerPointer < UBound(udpRxTrap))
                        ' Decode each variable binding

                        ProcSequence(udpRxTrap, iBerPointer, sValue, iInstance, iIndex)

                        Select Case iIndex
                            Case sysObjectID
                                sSysObjectId = sValue

                            Case sysName
                                sSysName = sValue

                            Case Else
                                sLstDat &= iIndex & "," & sValue & "," & iInstance & ","

                        End Select

                        iBerPointer = iBerPointer + 1

                        ' Step over the variable binding

                        Select Case udpRxTrap(iBerPointer)
                            Case &H82S
                                iBerPointer = iBerPointer + udpRxTrap(iBerPointer + 2) + &H100S * udpRxTrap(iBerPointer + 1) + 3
                            Case &H81S
                                iBerPointer = iBerPointer + udpRxTrap(iBerPointer + 1) + 2
                            Case Else
                                iBerPointer = iBerPointer + udpRxTrap(iBerPointer) + 1

                        End Select

                    Loop

                    lvwTrapsItem = New ListViewItem(sDateTime)

                    lvwTrapsItem.SubItems.Add(RxSource) ' source frame
                    lvwTrapsItem.SubItems.Add(sSlot) ' slot
                    lvwTrapsItem.SubItems.Add(RxTrapNo) ' trap name
                    lvwTrapsItem.SubItems.Add(sSysObjectId)
                    lvwTrapsItem.SubItems.Add(sSysName)
                    lvwTrapsItem.SubItems.Add(sTrapNo)
                    lvwTrapsItem.SubItems.Add(sLstDat)

                    lvwTrapsView.Items.Add(lvwTrapsItem)

                    ' Limit the size of the listview.
                    If lvwTrapsView.Items.Count > 4095 Then
                        lvwTrapsView.Items(0).Remove()
                    End If

                    lvwTrapsView.Items(lvwTrapsView.Items.Count - 1).EnsureVisible()

                    Beep()

                End If

            End If

        End If

        Catch ex As Exception When TypeOf ex Is IndexOutOfRangeException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is OverflowException
            ' The packet is not a well formed trap and is ignored
        End Try

        ' Wait for new data...
        MyTrapClient.BeginReceive(AddressOf TrapHandling, 0)

    End Sub

    ' Build the request packet and send it to the selected frame. Timer1 resends it until a reply arrives.
    Public Sub SendPacket(ByRef PType As Short)

        Dim iPduPos, iHeaderLen As Integer

        Dim txUdpArray(511) As Byte
        Dim iCnt As Integer

        iLastRequest = PType

        For iHeaderLen = 0 To UBound(budpPa)
            txUdpArray(iHeaderLen) = budpPa(iHeaderLen)
        Next iHeaderLen

        ' Add the community string

        txUdpArray(iHeaderLen) = Len(txtRxCommunity.Text)
        iHeaderLen = iHeaderLen + 1
        For iCnt = 1 To Len(txtRxCommunity.Text)
            txUdpArray(iHeaderLen) = Asc(Mid(txtRxCommunity.Text, iCnt, 1))
            iHeaderLen = iHeaderLen + 1
        Next iCnt

        ' Length information for the message so far

        txUdpArray(3) = iHeaderLen - 4

        Dim txUdpPdu(511) As Byte

        For iPduPos = 0 To UBound(budpPb)
            txUdpPdu(iPduPos) = budpPb(iPduPos)
        Next iPduPos

        Dim iSyntax As Short

        Dim sTemp() As String

        If PType = tPacketEnum.ptSetDatRequest Then

            OidToBERS(txUdpPdu, Val(Mid(Tree1.SelectedNode.Name, 3)), iPduPos)
            iPduPos = iPduPos + txUdpPdu(iPduPos) + 1

            ' Encode the value according to the syntax of the object
            iSyntax = MibData(Val(Mid(Tree1.SelectedNode.Name, 3))).mtiSyntax

            If (iSyntax = tSmiSyntax.smiINT) Or (iSyntax = tSmiSyntax.smiENUM) Then
                ' INTEGER/ENUMERATION:
                txUdpPdu(iPduPos) = tSmiSyntax.smiINT
                iPduPos = iPduPos + 1

                IntToBER(txtDataEntry.Text)

                If (BerResult(0) = 0) Then
                    MsgBox("Cant encode number correctly. Please try again", MsgBoxStyle.Information, "Data Entry Error")
                    Exit Sub
                End If

                txUdpPdu(iPduPos) = BerResult(0) ' Length is the number of bytes returned
                iPduPos = iPduPos + 1
                For iCnt = 1 To BerResult(0)
                    txUdpPdu(iPduPos) = BerResult(iCnt)
                    iPduPos = iPduPos + 1
                Next iCnt

                iPduPos = iPduPos - 1

            ElseIf (iSyntax = tSmiSyntax.smiSTR) Or (iSyntax = tSmiSyntax.smiPHYSICAL) Then
                ' DisplayString: the text is sent as characters

                txUdpPdu(iPduPos) = tSmiSyntax.smiOCTETSTR

                iPduPos = iPduPos + 1
                If (Len(txtDataEntry.Text) > 64) Then
                    MsgBox("The entry you have made has more than 64 characters, which is the limit of this program", MsgBoxStyle.Information, "Data Entry Too Big")
                    Exit Sub
                Else

                    ' One byte per character
                    txUdpPdu(iPduPos) = Len(txtDataEntry.Text)
                    iPduPos = iPduPos + 1
                    For iCnt = 1 To txUdpPdu(iPduPos - 1)
                        txUdpPdu(iPduPos) = Asc(Mid(txtDataEntry.Text, iCnt, 1))
                        iPduPos = iPduPos + 1
                    Next iCnt
                    iPduPos = iPduPos - 1
                End If

            ElseIf (iSyntax = tSmiSyntax.smiOCTETSTR) Then
                ' OCTET STRING:
                ' Entered as byte values separated by spaces.
                txUdpPdu(iPduPos) = tSmiSyntax.smiOCTETSTR
                iPduPos = iPduPos + 1
                sTemp = Split(txtDataEntry.Text, " ")
                If UBound(sTemp) > 64 Then
                    MsgBox("The entry you have made has more than 64 characters, which is the limit of this program", MsgBoxStyle.Information, "Data Entry Too Big")
                    Exit Sub
                End If

                txUdpPdu(iPduPos) = UBound(sTemp) + 1
                iPduPos = iPduPos + 1

                For iCnt = 0 To UBound(sTemp)
                    txUdpPdu(iPduPos) = Val(sTemp(iCnt)) Mod &H100S
                    iPduPos = iPduPos + 1
                Next iCnt

                iPduPos = iPduPos - 1

            ElseIf (iSyntax = tSmiSyntax.smiIPADDRESS) Then
                ' IpAddress in dotted format
                txUdpPdu(iPduPos) = tSmiSyntax.smiIPADDRESS
                iPduPos = iPduPos + 1

                sTemp = Split(txtDataEntry.Text, ".")

                If UBound(sTemp) <> 3 Then
                    MsgBox("Bad IP address format")
                    Exit Sub

                End If

                txUdpPdu(iPduPos) = UBound(sTemp) + 1
                iPduPos = iPduPos + 1

                For iCnt = 0 To UBound(sTemp)

                    txUdpPdu(iPduPos) = Val(sTemp(iCnt)) Mod &H100S
                    iPduPos = iPduPos + 1

                Next iCnt

                iPduPos = iPduPos - 1

            End If

            ' PDU type of the set request
            txUdpPdu(0) = tPacketEnum.ptSetDatRequest

        Else
            ' Request the current OID with a NULL value
            For iCnt = 0 To (iRxOID(0))
                txUdpPdu(iPduPos) = iRxOID(iCnt)
                iPduPos = iPduPos + 1
            Next iCnt
            txUdpPdu(iPduPos) = tSmiSyntax.smiNULL
            iPduPos = iPduPos + 1

        End If

        ' Enter in length data into the 4, 16 and 20 addresses.
        txUdpPdu(3) = iPduPos + 1 - 4
        txUdpPdu(16) = iPduPos + 1 - 17
        txUdpPdu(20) = iPduPos + 1 - 21

        ReDim Preserve txUdpPdu(iPduPos)

        ' Reset the length byte of the message
        txUdpArray(3) = txUdpArray(3) + iPduPos + 1

        iRequestId = (iRequestId + 1) Mod 128

        txUdpPdu(6) = iRequestId

        ' Now copy the PDU behind the message header
        For iCnt = 0 To iPduPos
            txUdpArray(iHeaderLen + iCnt) = txUdpPdu(iCnt)
        Next iCnt

        ReDim Preserve txUdpArray(txUdpArray(3) + 3)

        Try
            MyUdpClient.Send(txUdpArray, UBound(txUdpArray) + 1, txtRxIP.Text, CInt(txtRxPort.Text))
            Timer1.Enabled = True 'Timer used to manage resends

            iStats(5) = (iStats(5) + 1) Mod 4294967296.0

            txtNumPackets.Text = iStats(5)

        Catch General As Exception

            iLastRequest = 0
            LockWindowUpdate(0)

            Me.Tree1.Cursor = System.Windows.Forms.Cursors.Default

            Me.Timer1.Enabled = False

            iStats(5) = (iStats(5) + 1) Mod 4294967296.0

            MsgBox("A network connection is not available : " & General.Message, MsgBoxStyle.Information, " No Network")

        End Try

    End Sub

    Public Sub UdpHandling(ByVal Result As IAsyncResult)
        ' Receive the reply and process it on the form thread

        Dim NewDelegate As New CallUdp_DataArrival(AddressOf Udp_DataArrival)

        Try
            udpReceived = MyUdpClient.EndReceive(Result, RemoteEndPoint)
            Invoke(NewDelegate)

        Catch ex As System.ObjectDisposedException
            Exit Sub
        Catch ex As System.Net.Sockets.SocketException
            ' A port unreachable report of an earlier request ends only this receive
            MyUdpClient.BeginReceive(AddressOf UdpHandling, 0)
        End Try

    End Sub

    Public Sub mnuPollStart()
        ' Start the poll data process

        Dim TempStr As String

        TempStr = Tree1.SelectedNode.Name

        ' Move the selection out to the frame or slot node
        If CStr(Val(TempStr.Substring(2))) = sMibSlotOidIndex Then
            ' Already at the slot level
        ElseIf TempStr(1) = "0"c Then
            Tree1.SelectedNode = Tree1.Nodes.Find(TempStr(0) & "00-0", True)(0)
        Else
            Tree1.SelectedNode = Tree1.Nodes.Find(TempStr(0) & "0" & sMibSlotOidIndex & "-" & TempStr(1), True)(0)
        End If

        Tree1.Focus()
        System.Windows.Forms.Application.DoEvents()
        iLastRequest = 0 'must reset the request type to zero

        Tree1_NodeClickSub(Tree1.SelectedNode)

        Timer2.Enabled = True   ' Poll now.
        iCountdown = 0
        txtCountdown.Visible = True

        mnuPoll.DropDownItems(1).Enabled = True
        mnuPoll.DropDownItems(0).Enabled = False

    End Sub

    Public Sub mnuPollStop()
        ' Stop the poll data process
        Timer2.Enabled = False ' No more polling
        txtCountdown.Visible = False
        mnuPoll.DropDownItems(0).Enabled = True
        mnuPoll.DropDownItems(1).Enabled = False

    End Sub

    Public Sub mnuStatReset()
        Dim j As Short
        For j = 0 To UBound(iStats)
            iStats(j) = 0
        Next j

    End Sub

    Public Sub mnuStatClick()
        mnuStat.DropDownItems(0).Text = "tooBig     : " & iStats(0)

        mnuStat.DropDownItems(1).Text = "noSuchName : " & iStats(1)

        mnuStat.DropDownItems(2).Text = "badValue   : " & iStats(2)

        mnuStat.DropDownItems(3).Text = "readOnly   : " & iStats(3)

        mnuStat.DropDownItems(4).Text = "genErr     : " & iStats(4)

        mnuStat.DropDownItems(5).Text = "Packets    : " & iStats(5)

        mnuStat.DropDownItems(6).Text = "Retries    : " & iStats(6)

        mnuStat.DropDownItems(7).Text = "Failures   : " & iStats(7)

        mnuStat.DropDownItems(8).Text = "Traps      : " & iStats(8)

        mnuStat.DropDownItems(9).Text = "Upload Retries : " & iStats(9)

    End Sub

    ' The trap list is shown below the tree, which is shortened to make room for it.
    Public Sub mnuTrapsOn()
        Dim Listview As ListView

        Listview = lvwTrapsView

        If Listview.Visible = False Then

            If (Len(IPv4Address) = 0) Then
                MsgBox("No IPv4 addresses were found on this computer. No frames are contactable", MsgBoxStyle.Information, "No IP Address")
                Exit Sub
            End If

            ' Set up the UDP trap socket
            IsClosing = False

            Try

                MyTrapClient = New System.Net.Sockets.UdpClient(162) 'Set up UDP listener for traps

            Catch General As Exception
                MsgBox(("Trap Port is already in use on this computer:  " & General.Message), MsgBoxStyle.Information, " Trap Port Busy")
                Exit Sub
            End Try

            ' Start reading the traps.
            MyTrapClient.BeginReceive(AddressOf TrapHandling, 0)

            ' Set up the screen.

            Tree1.Height = Tree1.Height - 140

            Listview.Top = Tree1.Top + Tree1.Height

            Listview.Visible = True

            mnuTraps.DropDownItems(0).Text = "Turn Traps Off"
        Else

            Listview.Visible = False
            Tree1.Height = Tree1.Height + 140

            IsClosing = True
            MyTrapClient.Close()

            mnuTraps.DropDownItems(0).Text = "Turn Traps On"

        End If

        Listview = Nothing

    End Sub

    Public Sub TrapHandling(ByVal Result As IAsyncResult)
        Dim NewDelegate As New CallTrap_DataArrival(AddressOf Trap_DataArrival)

        If IsClosing Then Exit Sub

        Try
            If Not IsNothing(MyTrapClient.Client) Then
                udpRxTrap = MyTrapClient.EndReceive(Result, TrapEndPoint)
                Invoke(NewDelegate)

            End If

        Catch ex As System.ObjectDisposedException

            Exit Sub

        End Try

    End Sub

    Public Sub mnuTrapsConfirm()
        lvwTrapsView.Items.Clear()
        iTrapNo = 0

    End Sub

    Public Sub mnuTrapsDelAckd()
        Dim iCntr As Integer

        ' Must run the counter backwards as items are removed
        For iCntr = (lvwTrapsView.Items.Count - 1) To 0 Step -1

            With lvwTrapsView.Items(iCntr)
                If .Checked = True Then
                    .Remove()
                End If
            End With

        Next

        ' Renumber the remaining traps
        For iCntr = 0 To lvwTrapsView.Items.Count - 1
            lvwTrapsView.Items(iCntr).SubItems(6).Text = CStr(iCntr + 1)
        Next

    End Sub

    ' Procedure: Timer1_Tick
    ' Procedure Type: Event
    ' Purpose: Resend the UDP packet until a reply arrives, give up after the retries.
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        iRetryCount = iRetryCount + 1
        If iRetryCount > 2 Then

            Timer1.Enabled = False

            LockWindowUpdate(0)

            iStats(7) = (iStats(7) + 1) Mod 4294967296.0
            ' Communication failure
            Me.Tree1.Cursor = System.Windows.Forms.Cursors.Default

            iLastRequest = 0
            If Timer2.Enabled Then
                mnuPollStop()
            End If

            MsgBox("The request has timed out without a reply", MsgBoxStyle.Information, "Time Out")

        Else
            SendPacket(iLastRequest)
            iStats(6) = (iStats(6) + 1) Mod 4294967296.0
            txtLostPackets.Text = iStats(6)
        End If

        If MyUdpClient.Available > 1024 Then
            MyUdpClient.BeginReceive(AddressOf UdpHandling, 0)
        End If

    End Sub

    ' Procedure: Timer2_Tick
    ' Procedure Type: Event
    ' Purpose: Count down and poll the selected node.
    Private Sub Timer2_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer2.Tick

        iCountdown = (iCountdown + 1) Mod PollTime

        If iCountdown = 0 Then
            txtCountdown.Text = "POLL"
        Else
            txtCountdown.Text = PollTime - iCountdown
        End If

        If iCountdown = 0 Then
            Tree1_NodeClickSub(Tree1.SelectedNode)

        End If

    End Sub

    ' Disable the update menu when another frame is selected
    Private Sub Tree1_BeforeSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Tree1.BeforeSelect
        If Not Tree1.SelectedNode Is Nothing Then
            If Tree1.SelectedNode.Name.Chars(0) <> e.Node.Name.Chars(0) Then
                mnuUpdate.Enabled = False

            End If
        End If

    End Sub

    ' Procedure: Tree1_DblClick
    ' Procedure Type: Set data to be entered.
    ' Purpose: Allow user to enter data into the tree - works out which value the user wants to set.
    Private Sub Tree1_NodeMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles Tree1.NodeMouseDoubleClick
        Dim iSeg As Integer
        Dim iHit As Integer

        If Timer2.Enabled Then
            mnuPollStop()
        End If

        If iLastRequest <> lrGETNEXT Then
            iTxInstance = 0

            Dim sTempData As String
            Dim iIndex As Short
            sTempData = Tree1.SelectedNode.Name
            ' Extract the mib index part from the tree node name

            iIndex = Val(sTempData.Substring(2))

            txtRxCommunity.Text = sTempData(1) & txtRxCommunity.Text.Substring(1)

            If MibData(iIndex).mtsAccess > ctsReadOnly Then

                If MibData(Val(Tree1.SelectedNode.Parent.Name.Substring(2))).mtiSyntax = 0 Then
                    ' Table row: work out which column was clicked
                    Dim iPitch As Integer
                    Dim iLen, iLim As Integer
                    Dim sData As String

                    iLim = 1
                    iPitch = 0
                    sData = Tree1.SelectedNode.Text

                    For iLen = 0 To Len(sData) - 1
                        If sData(iLen) = ":" Then iLim = iLim + 1
                    Next iLen

                    iPitch = Tree1.SelectedNode.Bounds.Width \ iLim

                    iHit = (e.X - Tree1.SelectedNode.Bounds.X)

                    iSeg = iHit \ iPitch

                    If ((iSeg > 0) And (iSeg < iLim)) Then
                        iTxInstance = iSeg
                        Tree1_DblClickSub()
                    End If
                Else
                    iTxInstance = 0
                    Tree1_DblClickSub()

                End If
            End If
        End If

    End Sub

    Private Sub Tree1_DblClickSub()
        ' Shows the enumeration menu or the data entry box for the selected node.
        Dim iSyntax, iMibIndex As Integer
        Dim sEnumList As String
        Dim arrayenumListString() As String
        Dim enumListIndex, i As Integer

        iMibIndex = Val(Tree1.SelectedNode.Name.Substring(2))
        iSyntax = MibData(iMibIndex).mtiSyntax

        Select Case iSyntax

            Case tSmiSyntax.smiENUM

                ' Enum data type setting code
                sEnumList = MibData(iMibIndex).mtsEnum

                For i = 1 To Len(sEnumList)
                    If (Mid(sEnumList, i, 1) < " ") Then
                        ' Replace control characters
                        Mid(sEnumList, i, 1) = " "

                    End If

                Next i

                arrayenumListString = Split(sEnumList, ",")

                For enumListIndex = 0 To UBound(arrayenumListString)
                    arrayenumListString(enumListIndex) = arrayenumListString(enumListIndex).Trim()

                Next enumListIndex

                ' Now show the values on the screen
                cmsEnum.Items.Clear()
                For enumListIndex = 0 To UBound(arrayenumListString)
                    cmsEnum.Items.Add(arrayenumListString(enumListIndex))

                    AddHandler CType(cmsEnum.Items(enumListIndex), ToolStripMenuItem).Click, AddressOf cmsEnumClick

                Next enumListIndex

                cmsEnum.Show(Tree1, New Point(lMouseX, lMouseY))

            Case Else
                ' Text entry for all other types
                With txtDataEntry
                    .SetBounds(lMouseX + 20, lMouseY + 75, 134, 18)
                    .ReadOnly = False
                    .Visible = True
                    .Focus()

                    ' PickColText - Choice of instance to view
                    .Text = PickColText(iTxInstance)
                    .SelectionStart = 1000

                End With

        End Select

    End Sub

    Private Sub Tree1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Tree1.Enter
        txtDataEntry.Visible = False
        ' An entry confirmed with Enter is sent when the tree gets the focus back
        If txtDataEntry.ReadOnly Then
            txtDataEntry.ReadOnly = False
            SendPacket((tPacketEnum.ptSetDatRequest))
        End If

    End Sub

    Private Sub Tree1_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Tree1.MouseDown
        ' used for placing the entry boxes
        lMouseX = eventArgs.X
        lMouseY = eventArgs.Y

    End Sub

    Private Sub Tree1_NodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles Tree1.NodeMouseClick
        If Timer2.Enabled Then
            mnuPollStop()

        ElseIf eventArgs.Button = MouseButtons.Right Then
            ' Right click shows the description of the object

            txtInfo.Text = (MibData(Val(eventArgs.Node.Name.Substring(2))).mtsName) + " :" + vbCrLf + (MibData(Val(eventArgs.Node.Name.Substring(2))).mtsDescription)

            If (eventArgs.X + txtInfo.Width) < (Me.Width) Then
                txtInfo.Left = eventArgs.X
            Else
                txtInfo.Left = Me.Width - txtInfo.Width

            End If

            If (eventArgs.Y + txtInfo.Height) < (Tree1.Height) Then
                txtInfo.Top = eventArgs.Y + Tree1.Top + 10
            Else
                txtInfo.Top = Tree1.Height + Tree1.Top - txtInfo.Height

            End If

            txtInfo.Visible = True
            txtInfo.SelectionStart = 1000
            txtInfo.Focus()

        ElseIf iLastRequest <> lrGETNEXT Then
            If ((eventArgs.X + 15) > eventArgs.Node.Bounds.X) And eventArgs.X < (eventArgs.Node.Bounds.X + eventArgs.Node.Bounds.Width) Then
                Tree1_NodeClickSub(eventArgs.Node)

            End If
        End If

    End Sub

    ' Procedure: Tree1_NodeClickSub
    ' Procedure Type: Sets the frame details & sends requests
    '--------------------------------------------------------------
    Private Sub Tree1_NodeClickSub(ByVal Node As System.Windows.Forms.TreeNode)

        Dim iFrame As Integer

        System.Windows.Forms.Application.DoEvents()

        iRetryCount = 0 'Count used by timer function

        ' Frame IP Configuration

        sFrame = Node.Name(0)
        iFrame = (Asc(sFrame) - Asc("A"))

        txtRxIP.Text = Options(iFrame, 0)

        ' Transfer community
        txtRxCommunity.Text = Node.Name(1) & Options(iFrame, 2).Substring(1)

        txtRxPort.Text = Options(iFrame, 3)

        If Len(IPv4Address) = 0 Then
            MsgBox("No IPv4 addresses were found on this computer. No frames are contactable", MsgBoxStyle.Information, "No IP Address")
            Exit Sub
        End If

        Me.Tree1.SelectedNode = Node

        ' Only the frame and slot levels are polled
        If (Node.Name.Substring(1) = "00-0") Or (Node.Name.Substring(1).StartsWith("0" & sMibSlotOidIndex)) Then

            Dim iOction As Short

            ' Load up the starting OID
            For iOction = 0 To MibData(1).mtiOID(0)
                iRxOID(iOction) = MibData(1).mtiOID(iOction)
            Next iOction

            txtRxCommunity.Text = Node.Name(Node.Name.Length - 1) & txtRxCommunity.Text.Substring(1)

            LockWindowUpdate((Me.Tree1.Handle.ToInt32))

            iTxInstance = 0
            Me.Tree1.Cursor = System.Windows.Forms.Cursors.WaitCursor

            RemoteEndPoint.Address = Net.IPAddress.Parse(txtRxIP.Text)
            RemoteEndPoint.Port = CInt(txtRxPort.Text)

            SendPacket(lrGETNEXT)

        End If

    End Sub

    ' Procedure: PickColText
    ' Purpose: Return the text of the selected node - the part behind the first colon
    ' for instance 0, else the column of the instance.
    Public Function PickColText(ByVal iInstance As Short) As String
        Dim sTextSeg As System.String()
        Dim iColonAdr As Integer

        If iInstance = 0 Then
            iColonAdr = Tree1.SelectedNode.Text.IndexOf(":")
            PickColText = (Tree1.SelectedNode.Text.Substring(iColonAdr + 2))
        Else
            sTextSeg = Split(Tree1.SelectedNode.Text, ":")

            PickColText = sTextSeg(iInstance).Trim

        End If

    End Function

    ' Procedure: Udp_DataArrival
    ' Procedure Type: Callback for Request/response codes
    ' Purpose: Decode the reply and show the returned value in the tree.
    Private Sub Udp_DataArrival()

        iRxIndex = 0
        On Error Resume Next

        Dim rxNode As System.Windows.Forms.TreeNode
        Dim iUpBytePtr, iOidPtr, iUp As Integer
        Dim sUpFrame As String
        Dim sColumns() As String
        Dim iErrIndex As Short
        Dim iErrStatus As Short = 0
        Dim iInstance As Short

        Dim treeBranchKey, sMibName As String
        Dim sNewData As String = ""
        Dim ItemIcon As String
        Dim sModuleKey As String

        Dim li, lCnt, iUt As Integer

        iErrIndex = 0
        iInstance = 0
        treeBranchKey = ""

        If (UBound(udpReceived) = 0) Then GoTo SnmpPacketProcessingExit

        ' Step to the version value
        iUpBytePtr = 4
        Select Case udpReceived(1)
            Case &H82S

                iUpBytePtr = 6

            Case &H81S

                iUpBytePtr = 5

        End Select

        If udpReceived(iUpBytePtr) <> 0 Then GoTo SnmpPacketProcessingExit

        ' The first character of the community identifies the slot
        iUpBytePtr = iUpBytePtr + 2
        sUpFrame = Chr(udpReceived(iUpBytePtr + 1))
        iUpBytePtr = iUpBytePtr + udpReceived(iUpBytePtr) + 1

        ' Only a response PDU is processed
        If udpReceived(iUpBytePtr) <> lrRESPONSE Then GoTo SnmpPacketProcessingExit
        iUpBytePtr = iUpBytePtr + 1

        Select Case udpReceived(iUpBytePtr)
            Case &H82S
                iUpBytePtr = iUpBytePtr + 5
            Case &H81S
                iUpBytePtr = iUpBytePtr + 4
            Case Else
                iUpBytePtr = iUpBytePtr + 3

        End Select

        ' The reply must belong to the last request
        If udpReceived(iUpBytePtr) <> iRequestId Then GoTo SnmpPacketProcessingExit

        ' Clear the reply timer
        Timer1.Enabled = False
        iRetryCount = 0

        ' Error status and error index
        iUpBytePtr = iUpBytePtr + 3
        iErrStatus = udpReceived(iUpBytePtr)
        iUpBytePtr = iUpBytePtr + 3
        iErrIndex = udpReceived(iUpBytePtr)
        iUpBytePtr = iUpBytePtr + 2

        ' Step into the variable bindings
        Select Case udpReceived(iUpBytePtr)
            Case &H82S
                iUpBytePtr = iUpBytePtr + 3
            Case &H81S
                iUpBytePtr = iUpBytePtr + 2
            Case Else
                iUpBytePtr = iUpBytePtr + 1
        End Select

        ' Keep the returned OID for the next request
        iOidPtr = iUpBytePtr
        Select Case udpReceived(iOidPtr + 1)
            Case &H82S
                iOidPtr = iOidPtr + 5
            Case &H81S
                iOidPtr = iOidPtr + 4
            Case Else
                iOidPtr = iOidPtr + 3
        End Select

        For iUp = iOidPtr To udpReceived(iOidPtr) + iOidPtr
            iRxOID(iUp - iOidPtr) = udpReceived(iUp)
        Next iUp

        ProcSequence(udpReceived, iUpBytePtr, sNewData, iInstance, iRxIndex)

        sRxRootKey = Tree1.SelectedNode.Name
        sFrame = Mid(sRxRootKey, 1, 1)

        treeBranchKey = sFrame & sUpFrame & iRxIndex & "-" & Hex(iInstance)
        sMibName = MibData(iRxIndex).mtsName

        If iErrStatus = 0 Then ' no error, normal operation.

            If (MibData(iRxIndex).mtiOID(0) < 9) And (iInstance = 0) Then
                On Error Resume Next

                rxNode = Nothing
                rxNode = Tree1.Nodes.Find(treeBranchKey, True)(0)

                If (rxNode Is Nothing) Then
                    ' Node icon initialisation
                    ItemIcon = "3k"

                    If MibData(iRxIndex).mtsAccess > ctsReadOnly Then
                        ItemIcon = "5k"
                    End If

                    rxNode = Tree1.Nodes.Find(sRxRootKey, True)(0).Nodes.Add(treeBranchKey, Microsoft.VisualBasic.Left((sMibName & Space(20)), 14) & " : " & sNewData, ItemIcon, ItemIcon)

                Else

                    rxNode.Text = Microsoft.VisualBasic.Left((sMibName & Space(20)), 14) & " : " & sNewData
                End If
            Else

                ' Find the mib entry of the module product
                For Me.iRxMibStart = iMibProductsIndex To UBound(MibData)
                    If (MibData(iRxMibStart).mtiOID(7) = 3) And (MibData(iRxMibStart).mtiOID(8) = iRxProcOID(8)) Then
                        Exit For
                    End If
                Next

                On Error Resume Next
                rxNode = Nothing

                rxNode = Tree1.Nodes.Find(sFrame & sUpFrame & iRxMibStart & "-0", True)(0)

                ' If not, add the mib tree of the module here
                If (rxNode Is Nothing) Then
                    MibTree(iRxProcOID(8), sUpFrame)

                End If

                If iRxIndex = iMibSlotIndex Then
                    ' Slot entry

                    sModuleKey = Tree1.Nodes.Find(sFrame & sUpFrame & iRxIndex & "-0", True)(0).Parent.Name

                    On Error Resume Next
                    rxNode = Nothing
                    rxNode = Tree1.Nodes.Find(treeBranchKey, True)(0)

                    If (rxNode Is Nothing) Then
                        rxNode = Tree1.Nodes.Find(sModuleKey, True)(0).Nodes.Add(treeBranchKey, "Slot " & iInstance & "  :  " & sNewData, "6k", "7k")
                    Else
                        rxNode.Text = "Slot " & iInstance & Microsoft.VisualBasic.Left(("  :  " & sNewData & Space(20)), 20)
                    End If

                    If sNewData <> "noAgent" And sNewData <> "fenrovioPSU" Then
                        rxNode.ForeColor = System.Drawing.Color.Red
                    Else
                        rxNode.ForeColor = System.Drawing.Color.Black
                    End If

                    ' Before leaving remove the Number node
                    Tree1.Nodes.Find(sFrame & sUpFrame & iMibSlotNumberIndex & "-0", True)(0).Remove()

                    ' Bring the node into view
                    rxNode.EnsureVisible()
                ElseIf iRxIndex <> iMibSlotNumberIndex Then

                    treeBranchKey = sFrame & sUpFrame & iRxIndex & "-0"

                    rxNode = Nothing
                    rxNode = Tree1.Nodes.Find(treeBranchKey, True)(0)

                    If (rxNode Is Nothing) Then

                        ' Objects not in the mib files are added under their closest parent
                        If MibData(iRxIndex).mtsDescription = "New" Then
                            MibData(iRxIndex).mtsDescription = ""

                            iRxProcOID(0) = iRxProcOID(0) - 1

                            For li = 10 To UBound(MibData)

                                For lCnt = 0 To MibData(li).mtiOID(0)
                                    If MibData(li).mtiOID(lCnt) <> iRxProcOID(lCnt) Then Exit For
                                Next lCnt

                                If lCnt = (MibData(li).mtiOID(0) + 1) Then Exit For
                            Next li

                            If li > UBound(MibData) Then li = iRxMibStart
                            iRxProcOID(0) = iRxProcOID(0) + 1

                            Select Case MibData(iRxIndex).mtiSyntax
                                Case tSmiSyntax.smiSEQ, 0
                                    ItemIcon = "9k"
                                Case Else
                                    ' Node icon initialisation
                                    If MibData(iRxIndex).mtsAccess > ctsReadOnly Then
                                        ItemIcon = "5k"
                                    Else
                                        ItemIcon = "3k"
                                    End If

                            End Select

                            rxNode = Tree1.Nodes.Find(sFrame & sUpFrame & CStr(li) & "-0", True)(0).Nodes.Add(treeBranchKey, Microsoft.VisualBasic.Left((MibData(iRxIndex).mtsName & Space(20)), 20), ItemIcon, ItemIcon)
                            rxNode.ForeColor = System.Drawing.Color.Green

                        End If

                    End If

                    ' Add the data from the returned values.
                    If iLastRequest = tPacketEnum.ptSetDatRequest Then
                        If iInstance = 0 Then
                            If Len(sMibName) > 20 Then 'Text is not clipped.
                                rxNode.Text = sMibName & ": " & sNewData
                            Else
                                rxNode.Text = Microsoft.VisualBasic.Left((sMibName & Space(20)), 20) & ": " & sNewData
                            End If
                        Else
                            sColumns = Split(rxNode.Text, ":")
                            sColumns(iInstance) = Microsoft.VisualBasic.Left((" " & sNewData & Space(20)), Len(sColumns(0)))
                            rxNode.Text = Join(sColumns, ":")
                        End If

                    Else

                        li = 20 ' item width

                        Select Case iInstance

                            Case 2
                                rxNode.Text = (Microsoft.VisualBasic.Left((rxNode.Text & Space(li)), (li + li + 1))) & ": " & Microsoft.VisualBasic.Left((sNewData & Space(li)), (li - 1))
                            Case 0
                                If Len(sMibName) >= li Then
                                    rxNode.Text = sMibName & ": " & sNewData
                                Else
                                    rxNode.Text = Microsoft.VisualBasic.Left((sMibName & Space(20)), 20) & ": " & sNewData
                                End If
                            Case 1
                                rxNode.Text = Microsoft.VisualBasic.Left((sMibName & Space(li)), li) & ": " & sNewData
                            Case Is > 11
                                rxNode.Text = rxNode.Text & Microsoft.VisualBasic.Left((": " & sNewData & Space(li)), li)
                                sColumns = Split(rxNode.Text, ":")
                                For lCnt = 0 To UBound(sColumns)
                                    sColumns(lCnt) = Microsoft.VisualBasic.Left((" " & Trim(sColumns(lCnt)) & Space(18)), 16)
                                Next lCnt
                                rxNode.Text = Join(sColumns, ":")
                            Case Else
                                rxNode.Text = rxNode.Text & ": " & Microsoft.VisualBasic.Left((sNewData & Space(li)), li - 1)
                        End Select
                    End If

                    ' The update menu is enabled by the update mode value
                    If iRxIndex = iMibUpdateIndex Then
                        iUt = sNewData.IndexOf("(")
                        If Val(sNewData.Substring(iUt + 1)) < 14 Then
                            mnuUpdate.Enabled = True
                        Else
                            mnuUpdate.Enabled = False

                        End If
                    End If
                End If

            End If

        Else

            ' Error state identified. Branch off into the appropriate decode condition.
            Select Case (iErrStatus)

                Case 1 ' tooBig (1)
                    MsgBox(iErrStatus)
                    iStats(0) = (iStats(0) + 1) Mod 4294967296.0
                Case 2  ' noSuchName (2) - does not exist
                    iLastRequest = 0
                    On Error Resume Next
                    Tree1.Nodes.Find(treeBranchKey, True)(0).EnsureVisible()

                    iStats(1) = (iStats(1) + 1) Mod 4294967296.0

                Case 3  ' badValue (3) wrong syntax
                    MsgBox("The module has reported a bad value in the last message. No action took place.", MsgBoxStyle.Information, "Set Error")
                    iStats(2) = (iStats(2) + 1) Mod 4294967296.0
                Case 4  ' readOnly (4)
                    MsgBox("The module has reported that this object is not Writeable. No action took place.", MsgBoxStyle.Information, "Set Error")
                    iStats(3) = (iStats(3) + 1) Mod 4294967296.0
                Case 5  ' genErr (5)
                    iStats(4) = (iStats(4) + 1) Mod 4294967296.0
                Case Else

            End Select

        End If

        Select Case iLastRequest

            Case lrGETNEXT
                SendPacket(lrGETNEXT)

            Case Else
                iLastRequest = 0
                LockWindowUpdate(0)

                Me.Tree1.Cursor = System.Windows.Forms.Cursors.Default

                Me.Timer1.Enabled = False

        End Select

SnmpPacketProcessingExit:

        ' Wait for the next reply
        MyUdpClient.BeginReceive(AddressOf UdpHandling, 0)

    End Sub

    ' Adds the mib entries of a module to the tree below its slot.
    Private Sub MibTree(ByRef iModIdent As Short, ByVal sSlot As String)
        Dim k, n, iModuleEnd As Short
        Dim iPosition As Short
        Dim iParentOID(24) As Short
        Dim newNode As System.Windows.Forms.TreeNode
        Dim sSelectedIcon, sIcon As String
        Dim iSlotIdent As Integer

        ' Find the last mib entry of the module
        For iSlotIdent = iRxMibStart To UBound(MibData)
            If MibData(iSlotIdent).mtiOID(8) = iModIdent Then
                iModuleEnd = iSlotIdent

            End If
        Next iSlotIdent

        ' Module product
        newNode = (Tree1.Nodes.Find(sRxRootKey, True)(0).Nodes.Add(sFrame & sSlot & (iRxMibStart) & "-0", MibData((iRxMibStart)).mtsName, "9k", "9k"))

        k = 0

        For n = iRxMibStart + 1 To iModuleEnd
            If MibData(n).mtiOID(8) = iModIdent Then

                ' OID of the parent entry
                iParentOID(0) = MibData(n).mtiOID(0) - 1
                For k = 1 To iParentOID(0)
                    iParentOID(k) = MibData(n).mtiOID(k)
                Next k

                ' Find the parent entry
                For k = iRxMibStart To iModuleEnd
                    For iPosition = 0 To iParentOID(0)
                        If iParentOID(iPosition) <> MibData(k).mtiOID(iPosition) Then Exit For
                    Next iPosition
                    If iPosition = (iParentOID(0) + 1) Then Exit For

                Next k

                If k > iModuleEnd Then k = iRxMibStart

                Select Case MibData(n).mtiSyntax

                    Case tSmiSyntax.smiSEQ
                        sIcon = "9k"
                        sSelectedIcon = "9k"
                    Case 0 ' no syntax
                        sIcon = "9k"
                        sSelectedIcon = "9k"
                    Case Else
                        If MibData(n).mtsAccess > ctsReadOnly Then
                            sIcon = "5k"
                            sSelectedIcon = "5k"
                        Else
                            sIcon = "3k"
                            sSelectedIcon = "3k"

                        End If
                End Select

                newNode = Tree1.Nodes.Find(sFrame & sSlot & k & "-0", True)(0).Nodes.Add(sFrame & sSlot & n & "-0", Microsoft.VisualBasic.Left((MibData(n).mtsName & Space(20)), 20), sIcon, sSelectedIcon)
            End If
        Next n

    End Sub

    ' Procedure: txtDataEntry_KeyPress
    ' Only characters allowed for the syntax of the object are accepted.
    Private Sub txtDataEntry_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtDataEntry.KeyPress
        Dim ReplacedAscii As Short
        ReplacedAscii = Asc(eventArgs.KeyChar)
        Select Case ReplacedAscii
            Case 32 To 44, 58 To 126    ' punctuation and letters are blocked for integers
                If (MibData(Val(Mid(Tree1.SelectedNode.Name, 3))).mtiSyntax = tSmiSyntax.smiINT) Then
                    ReplacedAscii = 0

                End If
            Case 8, 45 ' backspace or minus
            Case 46 ' dot
            Case 48 To 57
                ' Allow number entry as default.
            Case Else
                ReplacedAscii = 0
        End Select

        eventArgs.KeyChar = Chr(ReplacedAscii)
        If (ReplacedAscii = 0) Then eventArgs.Handled = True

    End Sub

    Private Sub txtDataEntry_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtDataEntry.KeyDown
        With Tree1
            Select Case eventArgs.KeyCode

                Case Keys.Escape
                    txtDataEntry.Visible = False
                    .Focus()

                Case Keys.Enter
                    txtDataEntry.ReadOnly = True
                    .Focus()
                Case Keys.Up
                    txtDataEntry.Visible = False
                    .Focus()
                Case Keys.Down
                    txtDataEntry.Visible = False
                    .Focus()

            End Select
        End With

    End Sub

    Private Sub txtInfo_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtInfo.Leave
        txtInfo.Visible = False

    End Sub

    ' Procedure: BerToOID
    ' Procedure Type: Decoder
    ' Purpose: Decode a BER encoded OID into an array of sub identifiers, element 0 holds the count.
    Private Sub BerToOID(ByVal iFromIndex As Short, ByRef bSource() As Byte, ByRef iDestination() As Integer)

        Dim li As Short
        Dim lCnt As Short

        li = 1
        For lCnt = iFromIndex + 1 To iFromIndex + bSource(iFromIndex)

            If bSource(lCnt) < 128 Then
                iDestination(li) = bSource(lCnt)
                li = li + 1
            Else

                iDestination(li) = 0

                Do While bSource(lCnt) > 127
                    iDestination(li) = (iDestination(li) + (bSource(lCnt) - 128)) * 128
                    lCnt = lCnt + 1
                Loop

                iDestination(li) = iDestination(li) + bSource(lCnt)
                li = li + 1

            End If
        Next lCnt

        iDestination(0) = li - 1

    End Sub

    ' Procedure: Int To BER
    ' Procedure Type: encoder
    ' Purpose: convert the entered value to a BER integer in BerResult, element 0 holds the length.
    ' Called from: SendPacket
    Private Sub IntToBER(ByRef sInt As String)

        Dim eSend() As Byte
        Dim li, iOIDValue As Integer

        ReDim BerResult(4)

        Try
            iOIDValue = Val(sInt)

        Catch
            BerResult(0) = 0
            Exit Sub

        End Try

        eSend = BitConverter.GetBytes(iOIDValue)

        ' Number of bytes needed
        Select Case iOIDValue

            Case -128 To 127
                BerResult(0) = 1
            Case -32768 To 32767
                BerResult(0) = 2
            Case -8388608 To 8388607
                BerResult(0) = 3
            Case Else
                BerResult(0) = 4

        End Select

        ' Most significant byte first
        For li = 0 To BerResult(0) - 1

            BerResult(BerResult(0) - li) = eSend(li)

        Next li

    End Sub

    Public Function BERtoSInt(ByVal Index As Short, ByRef BerInt() As Byte) As Integer
        ' A fifth byte takes the leading 0 of an unsigned value of 2^31 or more
        Dim bValue(4) As Byte
        Dim li As Short

        ' Sign extension
        If BerInt(Index + 1) > 127 Then
            bValue(1) = &HFFS
            bValue(2) = &HFFS
            bValue(3) = &HFFS

        End If

        For li = 1 To BerInt(Index)
            bValue(BerInt(Index) - li) = BerInt(li + Index)

        Next li

        Return BitConverter.ToInt32(bValue, 0)

    End Function

    ' Procedure: LongToUnsigned
    ' Purpose: Read a 32 bit value as unsigned
    Public Function LongToUnsigned(ByRef Value As Integer) As Double

        If (Value < 0) Then
            LongToUnsigned = Value + 4294967296#
        Else
            LongToUnsigned = Value
        End If

    End Function

    ' Procedure: OidToBERS
    ' Procedure Type: encoder
    ' Purpose: convert the mib oid value to a BER array, followed by the instance.
    ' Called from: SendPacket
    ' Values up to &H7FFF are encoded.
    Public Sub OidToBERS(ByRef bTarget() As Byte, ByVal iFromIndex As Integer, ByVal iToIndex As Integer)
        Dim iSubId, iOutPos As Short
        Dim iCnt As Short

        iOutPos = 1

        For iCnt = 1 To MibData(iFromIndex).mtiOID(0)

            If MibData(iFromIndex).mtiOID(iCnt) > &H7FS Then
                iSubId = MibData(iFromIndex).mtiOID(iCnt)

                Select Case iSubId
                    Case &H4000S To &H7FFFS
                        bTarget(iToIndex + iOutPos) = (iSubId \ &H4000S) + &H80S
                        iSubId = iSubId Mod &H4000
                        iOutPos += 1

                        bTarget(iToIndex + iOutPos) = (iSubId \ &H80S) + &H80S
                        iSubId = (iSubId Mod &H80S)
                        iOutPos += 1

                        bTarget(iToIndex + iOutPos) = iSubId

                    Case &H80S To &H3FFFS
                        bTarget(iToIndex + iOutPos) = (iSubId \ &H80S) + &H80S
                        iSubId = iSubId Mod &H80S
                        iOutPos += 1
                        bTarget(iToIndex + iOutPos) = iSubId
                End Select

            Else
                ' Plain number simply set
                bTarget(iToIndex + iOutPos) = (MibData(iFromIndex).mtiOID(iCnt))

            End If

            iOutPos = iOutPos + 1

        Next iCnt

        bTarget(iToIndex) = iOutPos
        bTarget(iToIndex + iOutPos) = iTxInstance

    End Sub

    ' Procedure: ReadOptions
    ' Procedure Type: loads data into the options array from the configuration file
    ' Called from: Form Load
    Private Sub ReadOptions()
        Dim iRecNum, iFieldNo, li, lCnt As Integer
        Dim sHdLn() As String
        Dim strReadData As String

        iFieldNo = UBound(Options, 2) + 1

        ' Clear the options
        For li = 0 To UBound(Options)
            For lCnt = 0 To UBound(Options, 2)
                Options(li, lCnt) = ""
            Next

        Next

        ' Read in data as comma separated fields.
        strReadData = Dir(My.Application.Info.DirectoryPath & "\IRTsnmp.ini", FileAttribute.Normal)

        If strReadData = "IRTsnmp.ini" Then

            FileOpen(1, My.Application.Info.DirectoryPath & "\IRTsnmp.ini", OpenMode.Binary, OpenAccess.Default, OpenShare.Default)

            strReadData = New String(" "c, LOF(1) + 1)
            FileGet(1, strReadData)
            FileClose(1)

            sHdLn = Split(strReadData, ",", -1, CompareMethod.Binary)

            ' Handle more fields than options, and fewer fields than options.
            If UBound(sHdLn) >= ((UBound(Options) + 1) * iFieldNo - 1) Then
                iRecNum = UBound(Options)
            Else
                iRecNum = ((UBound(sHdLn) + 1) \ iFieldNo) - 1
            End If

            For li = 0 To iRecNum
                For lCnt = 0 To UBound(Options, 2)
                    Options(li, lCnt) = sHdLn(iFieldNo * li + lCnt)
                Next lCnt

            Next li

        End If

    End Sub

    ' Procedure: ProcSequence
    ' Purpose: Decode one variable binding - the mib index, the instance and the value as text.
    Private Sub ProcSequence(ByRef udpArray() As Byte, ByVal iPointer As Short, ByRef sValue As String, ByRef iInstance As Short, ByRef iIndex As Short)
        Dim li, lCnt As Short
        Dim iListNum As Integer
        Dim iValue As Integer
        Dim dTicks As Double
        Dim iValueOID() As Integer
        Dim sListing() As String

        sValue = ""

        ' Step over the sequence header
        iPointer = iPointer + 1

        Select Case udpArray(iPointer)
            Case &H82S
                iPointer = iPointer + 4
            Case &H81S
                iPointer = iPointer + 3
            Case Else
                iPointer = iPointer + 2
        End Select

        BerToOID(iPointer, udpArray, iRxProcOID)

        ' The last sub identifier is the instance
        iInstance = iRxProcOID(iRxProcOID(0))
        iRxProcOID(0) = iRxProcOID(0) - 1

        ' Find the mib entry of the object
        For iIndex = 0 To UBound(MibData)
            For lCnt = 0 To iRxProcOID(0)
                If (iRxProcOID(lCnt) <> MibData(iIndex).mtiOID(lCnt)) Then Exit For
            Next

            If lCnt = (iRxProcOID(0) + 1) Then
                Exit For
            End If
        Next iIndex

        If (iIndex > UBound(MibData)) Then

            ProcSequenceAdd(iIndex)

        End If

        ' Step to the value
        iPointer = iPointer + udpArray(iPointer) + 1

        Select Case udpArray(iPointer)

            Case tSmiSyntax.smiOID
                iValueOID = New Integer(24) {}
                iPointer = iPointer + 1
                BerToOID(iPointer, udpArray, iValueOID)

                For li = 1 To iValueOID(0)
                    sValue = sValue & CStr(iValueOID(li)) & "."

                Next li

                ' Show the name of the object where it is known
                For li = 1 To UBound(MibData)
                    For lCnt = 0 To iValueOID(0)
                        If iValueOID(lCnt) <> MibData(li).mtiOID(lCnt) Then Exit For

                    Next lCnt

                    If lCnt = iValueOID(0) + 1 Then
                        sValue = MibData(li).mtsName
                        Exit For

                    End If
                Next li

            Case tSmiSyntax.smiIPADDRESS
                iPointer = iPointer + 1
                sValue = CStr(udpArray(iPointer + 1))

                For li = (iPointer + 2) To (udpArray(iPointer) + iPointer)
                    sValue = sValue & "." & CStr(udpArray(li))

                Next li
            Case tSmiSyntax.smiOCTETSTR
                iPointer = iPointer + 1
                If iIndex <> 0 Then
                    Select Case MibData(iIndex).mtiSyntax
                        Case tSmiSyntax.smiSTR, tSmiSyntax.smiPHYSICAL
                            For li = (iPointer + 1) To (udpArray(iPointer) + iPointer)
                                sValue = sValue & Chr(udpArray(li))
                            Next li
                        Case Else
                            For li = (iPointer + 1) To (udpArray(iPointer) + iPointer)
                                sValue = sValue & CStr(udpArray(li)) & " "
                            Next li
                    End Select
                End If
            Case tSmiSyntax.smiINT
                iPointer = iPointer + 1
                iValue = BERtoSInt(iPointer, udpArray)
                sValue = CStr(iValue)

                ' Show the name of an enumerated value
                If (iIndex <> 0) Then
                    If MibData(iIndex).mtiSyntax = tSmiSyntax.smiENUM Then

                        sListing = Split(MibData(iIndex).mtsEnum, ",", -1, CompareMethod.Binary)

                        ' The label whose number in brackets is the value
                        For li = 0 To UBound(sListing)
                            iListNum = sListing(li).IndexOf("(")
                            If (iListNum > 0) AndAlso (Val(sListing(li).Substring(iListNum + 1)) = iValue) Then
                                sValue = sListing(li).Substring(0, iListNum)
                            End If
                        Next li
                    End If
                End If
            Case tSmiSyntax.smiTIMETICKS
                iPointer = iPointer + 1

                iValue = BERtoSInt(iPointer, udpArray)
                sValue = CStr(iValue)

                dTicks = LongToUnsigned(iValue)
                iValue = CLng(dTicks) \ 8640000
                sValue = CStr(iValue) & " Days "

                dTicks -= iValue * 8640000
                iValue = CLng(dTicks) \ 360000
                sValue = sValue & CStr(iValue) & " Hours "

                dTicks -= iValue * 360000
                iValue = CLng(dTicks) \ 6000
                sValue = sValue & CStr(iValue) & " Minutes "

                dTicks -= iValue * 6000
                iValue = CLng(dTicks) \ 100
                sValue = sValue & CStr(iValue) & " Seconds "

            Case tSmiSyntax.smiCOUNTER
                iPointer = iPointer + 1
                If udpArray(iPointer) <= 5 Then iValue = BERtoSInt(iPointer, udpArray)
                dTicks = LongToUnsigned(iValue)
                sValue = CStr(dTicks)

        End Select

        sValue = sValue.Trim()

    End Sub

    ' Procedure: ProcSequenceAdd
    ' Purpose: Add an entry to MibData for an object which is not in the mib files.
    ' Called from: ProcSequence
    Private Sub ProcSequenceAdd(ByVal iIndex As Integer)
        Dim li, lCnt, lPos As Integer

        ReDim Preserve MibData(UBound(MibData) + 1)

        lPos = iIndex
        MibData(lPos).Initialize()
        For li = 0 To iRxProcOID(0)

            MibData(lPos).mtiOID(li) = iRxProcOID(li)
        Next

        ' The name is the dotted OID
        MibData(lPos).mtsName = CStr(iRxProcOID(6))

        For lCnt = 7 To iRxProcOID(0)
            MibData(lPos).mtsName = MibData(lPos).mtsName & "." & CStr(iRxProcOID(lCnt))
        Next

        MibData(lPos).mtiSyntax = tSmiSyntax.smiSTR
        MibData(lPos).mtsAccess = ctsReadOnly
        MibData(lPos).mtsDescription = "New"

        MibData(lPos).mtsEnum = ""

    End Sub

    '------- FORM CONTROL SUB LISTINGS SECTION --------

    Private Sub cmsEnumClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The value of the chosen enumeration is the number in brackets

        Dim ss As String = DirectCast(sender, ToolStripMenuItem).Text

        txtDataEntry.Text = Val(Mid(ss, InStr(1, ss, "(") + 1))

        SendPacket(tPacketEnum.ptSetDatRequest) 'Set the value of the field just chosen

    End Sub

    Private Sub lvwTrapsView_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvwTrapsView.ItemCheck
        ' Process on a click of the check button to select or de-select  an item.
        With lvwTrapsView
            If e.CurrentValue = CheckState.Unchecked Then
                .Items.Item(e.Index).ForeColor = System.Drawing.Color.Black

            ElseIf e.CurrentValue = CheckState.Checked Then
                .Items.Item(e.Index).ForeColor = System.Drawing.Color.Red

            End If
        End With

    End Sub

    Private Sub lvwTrapsView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwTrapsView.MouseUp
        Dim hit As ListViewHitTestInfo
        Dim index As Integer

        Dim TrapDetails() As String
        ' groups of mib index, value and instance

        Dim newMenuItem As ToolStripMenuItem
        Dim x As Integer
        Dim TextResult As String

        hit = lvwTrapsView.HitTest(e.Location)

        If Not hit.Item Is Nothing Then
            index = hit.Item.SubItems.IndexOf(hit.SubItem)

            If index > 0 Then
                If InStr(1, hit.Item.SubItems(7).Text, ",", CompareMethod.Binary) Then

                    TrapDetails = Split(hit.Item.SubItems(7).Text, ",")
                    cmsTrapDetails.Items.Clear()

                    TextResult = MibData(CInt(TrapDetails(0))).mtsName

                    If Val(TrapDetails(2)) <> 0 Then

                        TextResult = TextResult & "(" & TrapDetails(2) & ")"
                    End If

                    newMenuItem = New ToolStripMenuItem(TextResult & " : " & TrapDetails(1))
                    cmsTrapDetails.Items.Add(newMenuItem)

                    If UBound(TrapDetails) > 2 Then
                        For x = 1 To (UBound(TrapDetails) - 1) \ 3
                            TextResult = MibData(CInt(TrapDetails((x * 3)))).mtsName

                            If Val(TrapDetails((x * 3) + 2)) <> 0 Then

                                TextResult = TextResult & "(" & TrapDetails((x * 3) + 2) & ")"
                            End If

                            cmsTrapDetails.Items.Add((TextResult & " : " & TrapDetails(x * 3 + 1)))
                        Next x
                    End If

                    cmsTrapDetails.Show(e.X + lvwTrapsView.Left, e.Y + lvwTrapsView.Top)
                End If
            End If
        End If

    End Sub

    Private Sub mnuUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUpdate.Click

        My.Forms.frmUpload.Show()

    End Sub

    Public Sub UpdateOff(ByVal Frame As String, ByVal Value As String)
        Tree1.SelectedNode = Tree1.Nodes.Find(Frame & ("0") & CStr(iMibUpdateIndex) & ("-0"), True)(0)

        txtRxCommunity.Text = "0" & Options(Asc(Frame) - Asc("A"), 2).Substring(1)

        txtDataEntry.Text = Value

        ' Sets the value in the module.
        SendPacket((tPacketEnum.ptSetDatRequest))

    End Sub

    ' Menu Options
    ' Shows the options form and brings the frames of the tree up to date.
    Private Sub mnuOptions_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOptions.Click

        My.Forms.frmOptionsEdit.ShowDialog()

        Dim iFrame As Short
        Dim iNodeIndex As Short
        Dim frameNode As System.Windows.Forms.TreeNode
        On Error Resume Next

        ' Add the new frames
        For iFrame = 0 To UBound(Options)
            frameNode = Nothing

            If Len(Options(iFrame, 0)) Then
                frameNode = Tree1.Nodes(Chr(iFrame + 65) & "00-0")
                ' if the node does not exist, add it.
                If frameNode Is Nothing Then
                    frameNode = Tree1.Nodes.Add(Chr(iFrame + 65) & "00-0", Options(iFrame, 1), "6k", "7k")
                    frameNode.ForeColor = System.Drawing.Color.Red
                End If
            End If
        Next iFrame

        ' Remove the deleted frames
        For iFrame = 0 To UBound(Options)
            iNodeIndex = -1

            iNodeIndex = Tree1.Nodes(Chr(iFrame + 65) & "00-0").Index

            If (iNodeIndex <> -1) And (Len(Options(iFrame, 0)) = 0) Then
                Tree1.Nodes.RemoveAt(iNodeIndex)
            End If

        Next iFrame

        ' Update the names of the frames
        For iFrame = 0 To UBound(Options)
            If Len(Options(iFrame, 0)) Then

                Tree1.Nodes(Chr(iFrame + 65) & "00-0").Text = Options(iFrame, 1)

            End If
        Next iFrame

    End Sub

    Private Sub mnuClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClear.Click
        ' This procedure removes the nodes below the frame or slot of the selection.
        Dim sKey As String
        Dim iNode As Integer

        sKey = Tree1.SelectedNode.Name

        If CStr(Val(sKey.Substring(2))) = sMibSlotOidIndex Then
            ' Already at the slot level
        ElseIf sKey(1) = "0"c Then
            Tree1.SelectedNode = Tree1.Nodes.Find(sKey(0) & "00-0", True)(0)

        Else

            Tree1.SelectedNode = Tree1.Nodes.Find(sKey(0) & "0" & sMibSlotOidIndex & "-" & sKey(1), True)(0)

        End If

        For iNode = Tree1.SelectedNode.Nodes.Count - 1 To 0 Step -1
            Tree1.SelectedNode.Nodes(iNode).Remove()
        Next iNode

    End Sub

    Private Sub mnuMibs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMibs.Click

        ' Show the list of mibs loaded into the application
        My.Forms.frmShowMibs.ShowDialog()

    End Sub

    ' Set up the timer data from the command line.
    Private Sub Timers_SetUp()
        Dim CommandData As String

        Dim sArgs() As String
        Dim iArg As Integer

        CommandData = Command()
        If Len(CommandData) > 0 Then

            sArgs = Split(CommandData, ",")
            For iArg = 0 To UBound(sArgs)
                If sArgs(iArg).StartsWith("T1") Then
                    Dim iEquals As Integer
                    Dim iValue As Integer

                    iEquals = sArgs(iArg).IndexOf("=")
                    iValue = Val(sArgs(iArg).Substring(iEquals + 1))

                    If iValue > 0 Then Timer1.Interval = iValue * 1000

                ElseIf sArgs(iArg).StartsWith("T2") Then

                    Dim iEquals As Integer
                    Dim iValue As Integer

                    iEquals = sArgs(iArg).IndexOf("=")
                    iValue = Val(sArgs(iArg).Substring(iEquals + 1))

                    If iValue > 0 Then PollTime = iValue

                ElseIf sArgs(iArg).StartsWith("T3") Then

                    Dim iEquals As Integer
                    Dim iValue As Integer

                    iEquals = sArgs(iArg).IndexOf("=")
                    iValue = Val(sArgs(iArg).Substring(iEquals + 1))

                    If iValue > 6 Then UpdateTime = iValue

                End If
            Next
        End If

    End Sub

    Public Delegate Sub CallTrap_DataArrival()
    Public Delegate Sub CallUdp_DataArrival()

End Class
