<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShowTrapDetails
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
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.lvwTraps = New System.Windows.Forms.ListView
		Me.SuspendLayout()
		'
		'lvwTraps
		'
		Me.lvwTraps.BackColor = System.Drawing.SystemColors.Window
		Me.lvwTraps.GridLines = True
		Me.lvwTraps.Location = New System.Drawing.Point(3, 3)
		Me.lvwTraps.MaximumSize = New System.Drawing.Size(1098, 377)
		Me.lvwTraps.Name = "lvwTraps"
		Me.lvwTraps.Size = New System.Drawing.Size(1098, 377)
		Me.lvwTraps.TabIndex = 8
		Me.lvwTraps.UseCompatibleStateImageBehavior = False
		'
		'frmShowTrapDetails
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(1113, 392)
		Me.Controls.Add(Me.lvwTraps)
		Me.MaximumSize = New System.Drawing.Size(1129, 430)
		Me.Name = "frmShowTrapDetails"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Trap Display"
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents lvwTraps As System.Windows.Forms.ListView
#End Region
End Class
