Namespace GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_ComponentBrowser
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
	Private components As System.ComponentModel.IContainer

	'Required by the Windows Form Designer
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.txtSearch = New System.Windows.Forms.TextBox
		Me.pnlResults = New System.Windows.Forms.Panel
		Me.SuspendLayout()
		'
		'txtSearch
		'
		Me.txtSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtSearch.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.txtSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtSearch.Location = New System.Drawing.Point(0, 0)
		Me.txtSearch.MaxLength = 100
		Me.txtSearch.Name = "txtSearch"
		Me.txtSearch.Size = New System.Drawing.Size(200, 22)
		Me.txtSearch.TabIndex = 0
		Me.txtSearch.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		'
		'pnlResults
		'
		Me.pnlResults.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pnlResults.Location = New System.Drawing.Point(0, 0)
		Me.pnlResults.Name = "pnlResults"
		Me.pnlResults.Size = New System.Drawing.Size(200, 0)
		Me.pnlResults.TabIndex = 1
		'
		'EH_ComponentBrowser
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(200, 22)
		Me.ControlBox = False
		Me.Controls.Add(Me.pnlResults)
		Me.Controls.Add(Me.txtSearch)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "EH_ComponentBrowser"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents txtSearch As System.Windows.Forms.TextBox
	Friend WithEvents pnlResults As System.Windows.Forms.Panel
End Class
End Namespace
