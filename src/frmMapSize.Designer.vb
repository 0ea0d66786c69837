<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMapSize
	Inherits System.Windows.Forms.Form
	Public WithEvents labWidth As System.Windows.Forms.Label
	Public WithEvents labHeight As System.Windows.Forms.Label
	Public WithEvents txtWidth As System.Windows.Forms.NumericUpDown
	Public WithEvents txtHeight As System.Windows.Forms.NumericUpDown
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.labWidth = New System.Windows.Forms.Label
		Me.labHeight = New System.Windows.Forms.Label
		Me.txtWidth = New System.Windows.Forms.NumericUpDown
		Me.txtHeight = New System.Windows.Forms.NumericUpDown
		Me.cmdOK = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'labWidth
		'
		Me.labWidth.Location = New System.Drawing.Point(16, 18)
		Me.labWidth.Name = "labWidth"
		Me.labWidth.Size = New System.Drawing.Size(48, 20)
		Me.labWidth.Text = "幅"
		'
		'labHeight
		'
		Me.labHeight.Location = New System.Drawing.Point(16, 50)
		Me.labHeight.Name = "labHeight"
		Me.labHeight.Size = New System.Drawing.Size(48, 20)
		Me.labHeight.Text = "高さ"
		'
		'txtWidth
		'
		Me.txtWidth.Location = New System.Drawing.Point(72, 16)
		Me.txtWidth.Maximum = 50
		Me.txtWidth.Minimum = 1
		Me.txtWidth.Name = "txtWidth"
		Me.txtWidth.Size = New System.Drawing.Size(64, 20)
		'
		'txtHeight
		'
		Me.txtHeight.Location = New System.Drawing.Point(72, 48)
		Me.txtHeight.Maximum = 50
		Me.txtHeight.Minimum = 1
		Me.txtHeight.Name = "txtHeight"
		Me.txtHeight.Size = New System.Drawing.Size(64, 20)
		'
		'cmdOK
		'
		Me.cmdOK.Location = New System.Drawing.Point(16, 84)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(56, 24)
		Me.cmdOK.Text = "OK"
		'
		'cmdCancel
		'
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(80, 84)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(56, 24)
		Me.cmdCancel.Text = "キャンセル"
		'
		'frmMapSize
		'
		Me.AcceptButton = Me.cmdOK
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(152, 120)
		Me.Controls.Add(Me.labWidth)
		Me.Controls.Add(Me.labHeight)
		Me.Controls.Add(Me.txtWidth)
		Me.Controls.Add(Me.txtHeight)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cmdCancel)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmMapSize"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "マップサイズの変更"
		Me.ResumeLayout(False)
	End Sub
End Class
