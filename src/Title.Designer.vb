<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class Title
	Inherits System.Windows.Forms.Form
	Public WithEvents labTitle As System.Windows.Forms.Label

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.labTitle = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'labTitle
		'
		Me.labTitle.Dock = System.Windows.Forms.DockStyle.Fill
		Me.labTitle.Font = New System.Drawing.Font(Me.Font.FontFamily, 20.0!)
		Me.labTitle.Name = "labTitle"
		Me.labTitle.Text = "ＭapＥditorＬayerＴype"
		Me.labTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'Title
		'
		Me.BackColor = System.Drawing.Color.White
		Me.ClientSize = New System.Drawing.Size(400, 200)
		Me.Controls.Add(Me.labTitle)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.Name = "Title"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.TopMost = True
		Me.ResumeLayout(False)
	End Sub
End Class
