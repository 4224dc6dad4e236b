<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShowMibs
#Region "Window Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents txtFind As System.Windows.Forms.TextBox
	Public WithEvents lblFind As System.Windows.Forms.Label
	Public WithEvents lblAdvice As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.txtFind = New System.Windows.Forms.TextBox
		Me.lblFind = New System.Windows.Forms.Label
		Me.lblAdvice = New System.Windows.Forms.Label
		Me.lvwMibs = New System.Windows.Forms.ListView
		Me.cmsEnum = New System.Windows.Forms.ContextMenuStrip(components)
		Me.SuspendLayout()
		'
		'txtFind
		'
		Me.txtFind.AcceptsReturn = True
		Me.txtFind.BackColor = System.Drawing.SystemColors.Window
		Me.txtFind.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtFind.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtFind.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtFind.Location = New System.Drawing.Point(691, 349)
		Me.txtFind.MaxLength = 0
		Me.txtFind.Name = "txtFind"
		Me.txtFind.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtFind.Size = New System.Drawing.Size(65, 20)
		Me.txtFind.TabIndex = 4
		'
		'lblFind
		'
		Me.lblFind.BackColor = System.Drawing.SystemColors.Control
		Me.lblFind.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblFind.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblFind.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblFind.Location = New System.Drawing.Point(669, 372)
		Me.lblFind.Name = "lblFind"
		Me.lblFind.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblFind.Size = New System.Drawing.Size(116, 17)
		Me.lblFind.TabIndex = 5
		Me.lblFind.Text = "Find Module Number"
		Me.lblFind.TextAlign = System.Drawing.ContentAlignment.TopCenter
		'
		'lblAdvice
		'
		Me.lblAdvice.BackColor = System.Drawing.SystemColors.Control
		Me.lblAdvice.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblAdvice.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblAdvice.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblAdvice.Location = New System.Drawing.Point(332, 349)
		Me.lblAdvice.Name = "lblAdvice"
		Me.lblAdvice.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblAdvice.Size = New System.Drawing.Size(273, 17)
		Me.lblAdvice.TabIndex = 6
		Me.lblAdvice.Text = "Left Click in a row with Syntax of Enum to see options."
		'
		'lvwMibs
		'
		Me.lvwMibs.BackColor = System.Drawing.SystemColors.Window
		Me.lvwMibs.GridLines = True
		Me.lvwMibs.Location = New System.Drawing.Point(1, 1)
		Me.lvwMibs.Name = "lvwMibs"
		Me.lvwMibs.Size = New System.Drawing.Size(1109, 330)
		Me.lvwMibs.TabIndex = 8
		Me.lvwMibs.UseCompatibleStateImageBehavior = False
		'
		'cmsEnum
		'
		Me.cmsEnum.Name = "cmsEnum"
		Me.cmsEnum.Size = New System.Drawing.Size(61, 4)
		'
		'frmShowMibs
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(1113, 392)
		Me.Controls.Add(Me.lvwMibs)
		Me.Controls.Add(Me.lblAdvice)
		Me.Controls.Add(Me.lblFind)
		Me.Controls.Add(Me.txtFind)
		Me.MaximumSize = New System.Drawing.Size(1129, 430)
		Me.MinimumSize = New System.Drawing.Size(0, 430)
		Me.Name = "frmShowMibs"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "MIB Display"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents lvwMibs As System.Windows.Forms.ListView
	Friend WithEvents cmsEnum As System.Windows.Forms.ContextMenuStrip
#End Region
End Class
