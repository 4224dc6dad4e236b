<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpload
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.lblFileName = New System.Windows.Forms.Label
        Me.lblSavedDate = New System.Windows.Forms.Label
        Me.lblFrame = New System.Windows.Forms.Label
        Me.lblSlot = New System.Windows.Forms.Label
        Me.lblType = New System.Windows.Forms.Label
        Me.lblFileSize = New System.Windows.Forms.Label
        Me.lblBytesSent = New System.Windows.Forms.Label
        Me.btnUpload = New System.Windows.Forms.Button
        Me.btnReprogram = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.timerTftp = New System.Windows.Forms.Timer(Me.components)
        Me.txtFileName = New System.Windows.Forms.TextBox
        Me.txtDateSaved = New System.Windows.Forms.TextBox
        Me.txtFrame = New System.Windows.Forms.TextBox
        Me.txtSlot = New System.Windows.Forms.TextBox
        Me.txtType = New System.Windows.Forms.TextBox
        Me.txtFileSize = New System.Windows.Forms.TextBox
        Me.txtBytesSent = New System.Windows.Forms.TextBox
        Me.lbxLog = New System.Windows.Forms.ListBox
        Me.btnTry = New System.Windows.Forms.Button
        Me.TimerReBootDelay = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'lblFileName
        '
        Me.lblFileName.AutoSize = True
        Me.lblFileName.Location = New System.Drawing.Point(87, 18)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(60, 13)
        Me.lblFileName.TabIndex = 0
        Me.lblFileName.Text = "FileName : "
        '
        'lblSavedDate
        '
        Me.lblSavedDate.AutoSize = True
        Me.lblSavedDate.Location = New System.Drawing.Point(74, 35)
        Me.lblSavedDate.Name = "lblSavedDate"
        Me.lblSavedDate.Size = New System.Drawing.Size(73, 13)
        Me.lblSavedDate.TabIndex = 1
        Me.lblSavedDate.Text = "Saved Date : "
        '
        'lblFrame
        '
        Me.lblFrame.AutoSize = True
        Me.lblFrame.Location = New System.Drawing.Point(102, 54)
        Me.lblFrame.Name = "lblFrame"
        Me.lblFrame.Size = New System.Drawing.Size(45, 13)
        Me.lblFrame.TabIndex = 2
        Me.lblFrame.Text = "Frame : "
        '
        'lblSlot
        '
        Me.lblSlot.AutoSize = True
        Me.lblSlot.Location = New System.Drawing.Point(113, 73)
        Me.lblSlot.Name = "lblSlot"
        Me.lblSlot.Size = New System.Drawing.Size(34, 13)
        Me.lblSlot.TabIndex = 3
        Me.lblSlot.Text = "Slot : "
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.lblType.Location = New System.Drawing.Point(107, 93)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(40, 13)
        Me.lblType.TabIndex = 4
        Me.lblType.Text = "Type : "
        '
        'lblFileSize
        '
        Me.lblFileSize.AutoSize = True
        Me.lblFileSize.Location = New System.Drawing.Point(95, 112)
        Me.lblFileSize.Name = "lblFileSize"
        Me.lblFileSize.Size = New System.Drawing.Size(52, 13)
        Me.lblFileSize.TabIndex = 10
        Me.lblFileSize.Text = "File Size :"
        '
        'lblBytesSent
        '
        Me.lblBytesSent.AutoSize = True
        Me.lblBytesSent.Location = New System.Drawing.Point(83, 130)
        Me.lblBytesSent.Name = "lblBytesSent"
        Me.lblBytesSent.Size = New System.Drawing.Size(64, 13)
        Me.lblBytesSent.TabIndex = 12
        Me.lblBytesSent.Text = "Bytes Sent :"
        '
        'btnUpload
        '
        Me.btnUpload.Enabled = False
        Me.btnUpload.Location = New System.Drawing.Point(11, 158)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(75, 23)
        Me.btnUpload.TabIndex = 15
        Me.btnUpload.Text = "Upload"
        Me.btnUpload.UseVisualStyleBackColor = True
        '
        'btnReprogram
        '
        Me.btnReprogram.Enabled = False
        Me.btnReprogram.Location = New System.Drawing.Point(116, 158)
        Me.btnReprogram.Name = "btnReprogram"
        Me.btnReprogram.Size = New System.Drawing.Size(75, 23)
        Me.btnReprogram.TabIndex = 16
        Me.btnReprogram.Text = "Reprogram"
        Me.btnReprogram.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(218, 158)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 23)
        Me.btnExit.TabIndex = 17
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'timerTftp
        '
        Me.timerTftp.Interval = 8000
        '
        'txtFileName
        '
        Me.txtFileName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFileName.Location = New System.Drawing.Point(153, 18)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(150, 13)
        Me.txtFileName.TabIndex = 18
        '
        'txtDateSaved
        '
        Me.txtDateSaved.BackColor = System.Drawing.SystemColors.Control
        Me.txtDateSaved.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDateSaved.Location = New System.Drawing.Point(153, 35)
        Me.txtDateSaved.Name = "txtDateSaved"
        Me.txtDateSaved.Size = New System.Drawing.Size(150, 13)
        Me.txtDateSaved.TabIndex = 19
        '
        'txtFrame
        '
        Me.txtFrame.BackColor = System.Drawing.SystemColors.Control
        Me.txtFrame.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFrame.Location = New System.Drawing.Point(153, 54)
        Me.txtFrame.Name = "txtFrame"
        Me.txtFrame.Size = New System.Drawing.Size(150, 13)
        Me.txtFrame.TabIndex = 20
        '
        'txtSlot
        '
        Me.txtSlot.BackColor = System.Drawing.SystemColors.Control
        Me.txtSlot.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSlot.Location = New System.Drawing.Point(153, 73)
        Me.txtSlot.Name = "txtSlot"
        Me.txtSlot.Size = New System.Drawing.Size(150, 13)
        Me.txtSlot.TabIndex = 21
        '
        'txtType
        '
        Me.txtType.BackColor = System.Drawing.SystemColors.Control
        Me.txtType.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtType.Location = New System.Drawing.Point(153, 93)
        Me.txtType.Name = "txtType"
        Me.txtType.Size = New System.Drawing.Size(150, 13)
        Me.txtType.TabIndex = 22
        '
        'txtFileSize
        '
        Me.txtFileSize.BackColor = System.Drawing.SystemColors.Control
        Me.txtFileSize.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFileSize.Location = New System.Drawing.Point(153, 112)
        Me.txtFileSize.Name = "txtFileSize"
        Me.txtFileSize.Size = New System.Drawing.Size(150, 13)
        Me.txtFileSize.TabIndex = 23
        '
        'txtBytesSent
        '
        Me.txtBytesSent.BackColor = System.Drawing.SystemColors.Control
        Me.txtBytesSent.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtBytesSent.Location = New System.Drawing.Point(153, 130)
        Me.txtBytesSent.Name = "txtBytesSent"
        Me.txtBytesSent.Size = New System.Drawing.Size(150, 13)
        Me.txtBytesSent.TabIndex = 24
        '
        'lbxLog
        '
        Me.lbxLog.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lbxLog.FormattingEnabled = True
        Me.lbxLog.Location = New System.Drawing.Point(17, 196)
        Me.lbxLog.Name = "lbxLog"
        Me.lbxLog.Size = New System.Drawing.Size(276, 160)
        Me.lbxLog.TabIndex = 25
        '
        'btnTry
        '
        Me.btnTry.BackColor = System.Drawing.SystemColors.Control
        Me.btnTry.Enabled = False
        Me.btnTry.Location = New System.Drawing.Point(86, 362)
        Me.btnTry.Name = "btnTry"
        Me.btnTry.Size = New System.Drawing.Size(139, 23)
        Me.btnTry.TabIndex = 26
        Me.btnTry.Text = "Try New Program"
        Me.btnTry.UseVisualStyleBackColor = False
        Me.btnTry.Visible = False
        '
        'TimerReBootDelay
        '
        Me.TimerReBootDelay.Interval = 7000
        '
        'frmUpload
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(311, 390)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnTry)
        Me.Controls.Add(Me.lbxLog)
        Me.Controls.Add(Me.txtBytesSent)
        Me.Controls.Add(Me.txtFileSize)
        Me.Controls.Add(Me.txtType)
        Me.Controls.Add(Me.txtSlot)
        Me.Controls.Add(Me.txtFrame)
        Me.Controls.Add(Me.txtDateSaved)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnReprogram)
        Me.Controls.Add(Me.btnUpload)
        Me.Controls.Add(Me.lblBytesSent)
        Me.Controls.Add(Me.lblFileSize)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.lblSlot)
        Me.Controls.Add(Me.lblFrame)
        Me.Controls.Add(Me.lblSavedDate)
        Me.Controls.Add(Me.lblFileName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpload"
        Me.Text = "Reprogram Module"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFileName As System.Windows.Forms.Label
    Friend WithEvents lblSavedDate As System.Windows.Forms.Label
    Friend WithEvents lblFrame As System.Windows.Forms.Label
    Friend WithEvents lblSlot As System.Windows.Forms.Label
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblFileSize As System.Windows.Forms.Label
    Friend WithEvents lblBytesSent As System.Windows.Forms.Label
    Friend WithEvents btnUpload As System.Windows.Forms.Button
    Friend WithEvents btnReprogram As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents timerTftp As System.Windows.Forms.Timer
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents txtDateSaved As System.Windows.Forms.TextBox
    Friend WithEvents txtFrame As System.Windows.Forms.TextBox
    Friend WithEvents txtSlot As System.Windows.Forms.TextBox
    Friend WithEvents txtType As System.Windows.Forms.TextBox
    Friend WithEvents txtFileSize As System.Windows.Forms.TextBox
    Friend WithEvents txtBytesSent As System.Windows.Forms.TextBox
    Friend WithEvents lbxLog As System.Windows.Forms.ListBox
    Friend WithEvents btnTry As System.Windows.Forms.Button
    Friend WithEvents TimerReBootDelay As System.Windows.Forms.Timer
End Class
