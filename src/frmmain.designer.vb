<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents mnuMibs As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuStat As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPoll As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTraps As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Public WithEvents txtCountdown As System.Windows.Forms.TextBox
    Public WithEvents Timer2 As System.Windows.Forms.Timer
    Public WithEvents txtRxPort As System.Windows.Forms.TextBox
    Public WithEvents txtDataEntry As System.Windows.Forms.TextBox
    Public WithEvents txtLostPackets As System.Windows.Forms.TextBox
    Public WithEvents txtNumPackets As System.Windows.Forms.TextBox
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents txtRxIP As System.Windows.Forms.TextBox
    Public WithEvents txtInfo As System.Windows.Forms.TextBox
    Public WithEvents txtRxCommunity As System.Windows.Forms.TextBox
    Public WithEvents ImageList1 As System.Windows.Forms.ImageList
    Public WithEvents Tree1 As System.Windows.Forms.TreeView
    Friend WithEvents cmsEnum As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsTrapDetails As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents lvwTrapsView As System.Windows.Forms.ListView
    Friend WithEvents mnuUpdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCommand As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents T1xRetryTimerDefault1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents T2xPollingCounterDefault5ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents T3xUploadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CommandLineOptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtRxPort = New System.Windows.Forms.TextBox()
        Me.txtLostPackets = New System.Windows.Forms.TextBox()
        Me.txtNumPackets = New System.Windows.Forms.TextBox()
        Me.txtRxIP = New System.Windows.Forms.TextBox()
        Me.txtRxCommunity = New System.Windows.Forms.TextBox()
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
        Me.mnuMibs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStat = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPoll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTraps = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCommand = New System.Windows.Forms.ToolStripMenuItem()
        Me.CommandLineOptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.T1xRetryTimerDefault1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.T2xPollingCounterDefault5ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.T3xUploadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtCountdown = New System.Windows.Forms.TextBox()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.txtDataEntry = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.txtInfo = New System.Windows.Forms.TextBox()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Tree1 = New System.Windows.Forms.TreeView()
        Me.cmsEnum = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsTrapDetails = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.lvwTrapsView = New System.Windows.Forms.ListView()
        Me.MainMenu1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtRxPort
        '
        Me.txtRxPort.AcceptsReturn = True
        Me.txtRxPort.BackColor = System.Drawing.SystemColors.Control
        Me.txtRxPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRxPort.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRxPort.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRxPort.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRxPort.Location = New System.Drawing.Point(800, 32)
        Me.txtRxPort.MaxLength = 0
        Me.txtRxPort.Name = "txtRxPort"
        Me.txtRxPort.ReadOnly = True
        Me.txtRxPort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRxPort.Size = New System.Drawing.Size(33, 20)
        Me.txtRxPort.TabIndex = 7
        Me.txtRxPort.TabStop = False
        Me.txtRxPort.Text = "161"
        Me.ToolTip1.SetToolTip(Me.txtRxPort, "Remote Port")
        '
        'txtLostPackets
        '
        Me.txtLostPackets.AcceptsReturn = True
        Me.txtLostPackets.BackColor = System.Drawing.SystemColors.Control
        Me.txtLostPackets.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLostPackets.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLostPackets.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLostPackets.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLostPackets.Location = New System.Drawing.Point(336, 32)
        Me.txtLostPackets.MaxLength = 0
        Me.txtLostPackets.Name = "txtLostPackets"
        Me.txtLostPackets.ReadOnly = True
        Me.txtLostPackets.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLostPackets.Size = New System.Drawing.Size(41, 20)
        Me.txtLostPackets.TabIndex = 5
        Me.txtLostPackets.TabStop = False
        Me.txtLostPackets.Text = "0"
        Me.ToolTip1.SetToolTip(Me.txtLostPackets, "Packet re-tries")
        '
        'txtNumPackets
        '
        Me.txtNumPackets.AcceptsReturn = True
        Me.txtNumPackets.BackColor = System.Drawing.SystemColors.Control
        Me.txtNumPackets.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumPackets.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNumPackets.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumPackets.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNumPackets.Location = New System.Drawing.Point(256, 32)
        Me.txtNumPackets.MaxLength = 0
        Me.txtNumPackets.Name = "txtNumPackets"
        Me.txtNumPackets.ReadOnly = True
        Me.txtNumPackets.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNumPackets.Size = New System.Drawing.Size(65, 20)
        Me.txtNumPackets.TabIndex = 4
        Me.txtNumPackets.TabStop = False
        Me.txtNumPackets.Text = "0"
        Me.ToolTip1.SetToolTip(Me.txtNumPackets, "Packets sent")
        '
        'txtRxIP
        '
        Me.txtRxIP.AcceptsReturn = True
        Me.txtRxIP.BackColor = System.Drawing.SystemColors.Control
        Me.txtRxIP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRxIP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRxIP.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRxIP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRxIP.Location = New System.Drawing.Point(584, 32)
        Me.txtRxIP.MaxLength = 0
        Me.txtRxIP.Name = "txtRxIP"
        Me.txtRxIP.ReadOnly = True
        Me.txtRxIP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRxIP.Size = New System.Drawing.Size(89, 20)
        Me.txtRxIP.TabIndex = 3
        Me.txtRxIP.TabStop = False
        Me.txtRxIP.Text = "IP"
        Me.ToolTip1.SetToolTip(Me.txtRxIP, "IP Address")
        '
        'txtRxCommunity
        '
        Me.txtRxCommunity.AcceptsReturn = True
        Me.txtRxCommunity.BackColor = System.Drawing.SystemColors.Control
        Me.txtRxCommunity.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRxCommunity.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRxCommunity.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRxCommunity.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRxCommunity.Location = New System.Drawing.Point(680, 32)
        Me.txtRxCommunity.MaxLength = 0
        Me.txtRxCommunity.Name = "txtRxCommunity"
        Me.txtRxCommunity.ReadOnly = True
        Me.txtRxCommunity.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRxCommunity.Size = New System.Drawing.Size(113, 20)
        Me.txtRxCommunity.TabIndex = 1
        Me.txtRxCommunity.TabStop = False
        Me.txtRxCommunity.Text = "Community"
        Me.ToolTip1.SetToolTip(Me.txtRxCommunity, "Community")
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMibs, Me.mnuStat, Me.mnuOptions, Me.mnuPoll, Me.mnuTraps, Me.mnuUpdate, Me.mnuClear, Me.mnuHelp})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(925, 24)
        Me.MainMenu1.TabIndex = 12
        '
        'mnuMibs
        '
        Me.mnuMibs.Name = "mnuMibs"
        Me.mnuMibs.Size = New System.Drawing.Size(45, 20)
        Me.mnuMibs.Text = "&Mibs"
        '
        'mnuStat
        '
        Me.mnuStat.Name = "mnuStat"
        Me.mnuStat.Size = New System.Drawing.Size(65, 20)
        Me.mnuStat.Text = "&Statistics"
        '
        'mnuOptions
        '
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(61, 20)
        Me.mnuOptions.Text = "&Options"
        '
        'mnuPoll
        '
        Me.mnuPoll.Name = "mnuPoll"
        Me.mnuPoll.Size = New System.Drawing.Size(39, 20)
        Me.mnuPoll.Text = "&Poll"
        '
        'mnuTraps
        '
        Me.mnuTraps.Name = "mnuTraps"
        Me.mnuTraps.Size = New System.Drawing.Size(48, 20)
        Me.mnuTraps.Text = "&Traps"
        '
        'mnuUpdate
        '
        Me.mnuUpdate.Enabled = False
        Me.mnuUpdate.Name = "mnuUpdate"
        Me.mnuUpdate.Size = New System.Drawing.Size(57, 20)
        Me.mnuUpdate.Text = "&Update"
        '
        'mnuClear
        '
        Me.mnuClear.Name = "mnuClear"
        Me.mnuClear.Size = New System.Drawing.Size(69, 20)
        Me.mnuClear.Text = "&Clear Slot"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAbout, Me.mnuCommand})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(156, 22)
        Me.mnuAbout.Text = "About"
        '
        'mnuCommand
        '
        Me.mnuCommand.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CommandLineOptionsToolStripMenuItem, Me.ToolStripMenuItem1, Me.T1xRetryTimerDefault1ToolStripMenuItem, Me.T2xPollingCounterDefault5ToolStripMenuItem, Me.T3xUploadToolStripMenuItem})
        Me.mnuCommand.Name = "mnuCommand"
        Me.mnuCommand.Size = New System.Drawing.Size(156, 22)
        Me.mnuCommand.Text = "Command Line"
        '
        'CommandLineOptionsToolStripMenuItem
        '
        Me.CommandLineOptionsToolStripMenuItem.Name = "CommandLineOptionsToolStripMenuItem"
        Me.CommandLineOptionsToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.CommandLineOptionsToolStripMenuItem.Text = "Command Line Options"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(267, 6)
        '
        'T1xRetryTimerDefault1ToolStripMenuItem
        '
        Me.T1xRetryTimerDefault1ToolStripMenuItem.Name = "T1xRetryTimerDefault1ToolStripMenuItem"
        Me.T1xRetryTimerDefault1ToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.T1xRetryTimerDefault1ToolStripMenuItem.Text = "T1=x  Retry Timer  (Default = 1)"
        '
        'T2xPollingCounterDefault5ToolStripMenuItem
        '
        Me.T2xPollingCounterDefault5ToolStripMenuItem.Name = "T2xPollingCounterDefault5ToolStripMenuItem"
        Me.T2xPollingCounterDefault5ToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.T2xPollingCounterDefault5ToolStripMenuItem.Text = "T2=x  Polling Counter  (Default = 5)"
        '
        'T3xUploadToolStripMenuItem
        '
        Me.T3xUploadToolStripMenuItem.Name = "T3xUploadToolStripMenuItem"
        Me.T3xUploadToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.T3xUploadToolStripMenuItem.Text = "T3=x  Upload Timeout  (Default = 10)"
        '
        'txtCountdown
        '
        Me.txtCountdown.AcceptsReturn = True
        Me.txtCountdown.BackColor = System.Drawing.SystemColors.Control
        Me.txtCountdown.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCountdown.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCountdown.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCountdown.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCountdown.Location = New System.Drawing.Point(136, 32)
        Me.txtCountdown.MaxLength = 0
        Me.txtCountdown.Name = "txtCountdown"
        Me.txtCountdown.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCountdown.Size = New System.Drawing.Size(41, 20)
        Me.txtCountdown.TabIndex = 8
        Me.txtCountdown.TabStop = False
        Me.txtCountdown.Visible = False
        '
        'Timer2
        '
        Me.Timer2.Interval = 1000
        '
        'txtDataEntry
        '
        Me.txtDataEntry.AcceptsReturn = True
        Me.txtDataEntry.BackColor = System.Drawing.Color.FromArgb(192, 255, 255)
        Me.txtDataEntry.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDataEntry.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDataEntry.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDataEntry.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDataEntry.Location = New System.Drawing.Point(432, 32)
        Me.txtDataEntry.MaxLength = 0
        Me.txtDataEntry.Name = "txtDataEntry"
        Me.txtDataEntry.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDataEntry.Size = New System.Drawing.Size(134, 18)
        Me.txtDataEntry.TabIndex = 6
        Me.txtDataEntry.TabStop = False
        Me.txtDataEntry.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'txtInfo
        '
        Me.txtInfo.AcceptsReturn = True
        Me.txtInfo.BackColor = System.Drawing.SystemColors.Window
        Me.txtInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtInfo.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtInfo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInfo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtInfo.Location = New System.Drawing.Point(344, 376)
        Me.txtInfo.MaxLength = 0
        Me.txtInfo.Multiline = True
        Me.txtInfo.Name = "txtInfo"
        Me.txtInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtInfo.Size = New System.Drawing.Size(289, 121)
        Me.txtInfo.TabIndex = 2
        Me.txtInfo.TabStop = False
        Me.txtInfo.Text = "Text1"
        Me.txtInfo.Visible = False
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.ImageList1.Images.SetKeyName(0, "1k")
        Me.ImageList1.Images.SetKeyName(1, "2k")
        Me.ImageList1.Images.SetKeyName(2, "3k")
        Me.ImageList1.Images.SetKeyName(3, "4k")
        Me.ImageList1.Images.SetKeyName(4, "5k")
        Me.ImageList1.Images.SetKeyName(5, "6k")
        Me.ImageList1.Images.SetKeyName(6, "7k")
        Me.ImageList1.Images.SetKeyName(7, "8k")
        Me.ImageList1.Images.SetKeyName(8, "9k")
        '
        'Tree1
        '
        Me.Tree1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Tree1.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Tree1.FullRowSelect = True
        Me.Tree1.HideSelection = False
        Me.Tree1.Indent = 20
        Me.Tree1.Location = New System.Drawing.Point(8, 54)
        Me.Tree1.Name = "Tree1"
        Me.Tree1.Size = New System.Drawing.Size(910, 453)
        Me.Tree1.Sorted = True
        Me.Tree1.TabIndex = 0
        '
        'cmsEnum
        '
        Me.cmsEnum.Name = "cmsEnum"
        Me.cmsEnum.Size = New System.Drawing.Size(61, 4)
        '
        'cmsTrapDetails
        '
        Me.cmsTrapDetails.Name = "cmsTrapDetails"
        Me.cmsTrapDetails.Size = New System.Drawing.Size(61, 4)
        '
        'lvwTrapsView
        '
        Me.lvwTrapsView.BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
        Me.lvwTrapsView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvwTrapsView.GridLines = True
        Me.lvwTrapsView.HideSelection = False
        Me.lvwTrapsView.Location = New System.Drawing.Point(30, 513)
        Me.lvwTrapsView.Name = "lvwTrapsView"
        Me.lvwTrapsView.Size = New System.Drawing.Size(868, 117)
        Me.lvwTrapsView.TabIndex = 13
        Me.lvwTrapsView.UseCompatibleStateImageBehavior = False
        Me.lvwTrapsView.View = System.Windows.Forms.View.Details
        Me.lvwTrapsView.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(925, 642)
        Me.Controls.Add(Me.lvwTrapsView)
        Me.Controls.Add(Me.txtCountdown)
        Me.Controls.Add(Me.txtRxPort)
        Me.Controls.Add(Me.txtDataEntry)
        Me.Controls.Add(Me.txtLostPackets)
        Me.Controls.Add(Me.txtNumPackets)
        Me.Controls.Add(Me.txtRxIP)
        Me.Controls.Add(Me.txtInfo)
        Me.Controls.Add(Me.txtRxCommunity)
        Me.Controls.Add(Me.Tree1)
        Me.Controls.Add(Me.MainMenu1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 50)
        Me.Name = "frmMain"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FENROVIO SNMP Browser"
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
