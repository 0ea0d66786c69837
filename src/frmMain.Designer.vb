<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMain
	Inherits System.Windows.Forms.Form
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
	Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuFileItem_0 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuFileItem_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuFileItem_2 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents _mnuFileItem_3 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuFileItem_4 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuFileItem_5 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuFileItem_6 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents _mnuFileItem_7 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuEditItem_0 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuEditItem_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuEditItem_2 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuEditItem_3 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuEditItem_4 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuEditItem_5 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuEditItem_6 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents _mnuEditItem_7 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuEditItem_8 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuDisplay As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuDisplayItem_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuDisplayItem_2 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuDisplayItem_3 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuDisplayItem_4 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuDisplayItem_5 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents _mnuDisplayItem_6 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuDisplayItem_7 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents picMain As System.Windows.Forms.PictureBox
	Public WithEvents VScroll_Renamed As System.Windows.Forms.VScrollBar
	Public WithEvents HScroll_Renamed As System.Windows.Forms.HScrollBar
	Public WithEvents guideLab As System.Windows.Forms.Label
	Public WithEvents picGlobalMap As System.Windows.Forms.PictureBox
	Public WithEvents saveButton As System.Windows.Forms.Button
	Public WithEvents cmdUndo As System.Windows.Forms.Button
	Public WithEvents cmdCopy As System.Windows.Forms.Button
	Public WithEvents cmdPaste As System.Windows.Forms.Button
	Public WithEvents deleteButton As System.Windows.Forms.Button
	Public WithEvents gridButton As System.Windows.Forms.Button
	Public WithEvents coodinateButton As System.Windows.Forms.Button
	Public WithEvents numberButton As System.Windows.Forms.Button
	Public WithEvents layernetButton As System.Windows.Forms.Button
	Public WithEvents buttun_SelectConfig As System.Windows.Forms.Button
	Public WithEvents layerbaseButton As System.Windows.Forms.Button
	Public WithEvents layertopButton As System.Windows.Forms.Button
	Public WithEvents cboTerrainList As System.Windows.Forms.ComboBox
	Public WithEvents labChipType As System.Windows.Forms.Label
	Public WithEvents picTerrainBitmap As System.Windows.Forms.PictureBox
	Public WithEvents cmdPrevPage As System.Windows.Forms.Button
	Public WithEvents labChipBitmap As System.Windows.Forms.Label
	Public WithEvents cmdNextPage As System.Windows.Forms.Button
	Public WithEvents picCurrent As System.Windows.Forms.PictureBox
	Public WithEvents labTerrainType As System.Windows.Forms.Label
	Public WithEvents labTerrainCost As System.Windows.Forms.Label
	Public WithEvents labTerrainEva As System.Windows.Forms.Label
	Public WithEvents labTerrainDamage As System.Windows.Forms.Label
	Public WithEvents labTerrainAb As System.Windows.Forms.Label
	Public WithEvents netLab As System.Windows.Forms.Label
	Public WithEvents whiteLab As System.Windows.Forms.Label
	''' <summary>
	''' The Display items by their number; 0 and 5 (a separator) are Nothing.
	''' </summary>
	Public mnuDisplayItem() As System.Windows.Forms.ToolStripMenuItem

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.MainMenu1 = New System.Windows.Forms.MenuStrip
		Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuFileItem_0 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuFileItem_1 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuFileItem_2 = New System.Windows.Forms.ToolStripSeparator
		Me._mnuFileItem_3 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuFileItem_4 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuFileItem_5 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuFileItem_6 = New System.Windows.Forms.ToolStripSeparator
		Me._mnuFileItem_7 = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuEditItem_0 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuEditItem_1 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuEditItem_2 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuEditItem_3 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuEditItem_4 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuEditItem_5 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuEditItem_6 = New System.Windows.Forms.ToolStripSeparator
		Me._mnuEditItem_7 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuEditItem_8 = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuDisplay = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuDisplayItem_1 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuDisplayItem_2 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuDisplayItem_3 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuDisplayItem_4 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuDisplayItem_5 = New System.Windows.Forms.ToolStripSeparator
		Me._mnuDisplayItem_6 = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuDisplayItem_7 = New System.Windows.Forms.ToolStripMenuItem
		Me.picMain = New System.Windows.Forms.PictureBox
		Me.VScroll_Renamed = New System.Windows.Forms.VScrollBar
		Me.HScroll_Renamed = New System.Windows.Forms.HScrollBar
		Me.guideLab = New System.Windows.Forms.Label
		Me.picGlobalMap = New System.Windows.Forms.PictureBox
		Me.saveButton = New System.Windows.Forms.Button
		Me.cmdUndo = New System.Windows.Forms.Button
		Me.cmdCopy = New System.Windows.Forms.Button
		Me.cmdPaste = New System.Windows.Forms.Button
		Me.deleteButton = New System.Windows.Forms.Button
		Me.gridButton = New System.Windows.Forms.Button
		Me.coodinateButton = New System.Windows.Forms.Button
		Me.numberButton = New System.Windows.Forms.Button
		Me.layernetButton = New System.Windows.Forms.Button
		Me.buttun_SelectConfig = New System.Windows.Forms.Button
		Me.layerbaseButton = New System.Windows.Forms.Button
		Me.layertopButton = New System.Windows.Forms.Button
		Me.cboTerrainList = New System.Windows.Forms.ComboBox
		Me.labChipType = New System.Windows.Forms.Label
		Me.picTerrainBitmap = New System.Windows.Forms.PictureBox
		Me.cmdPrevPage = New System.Windows.Forms.Button
		Me.labChipBitmap = New System.Windows.Forms.Label
		Me.cmdNextPage = New System.Windows.Forms.Button
		Me.picCurrent = New System.Windows.Forms.PictureBox
		Me.labTerrainType = New System.Windows.Forms.Label
		Me.labTerrainCost = New System.Windows.Forms.Label
		Me.labTerrainEva = New System.Windows.Forms.Label
		Me.labTerrainDamage = New System.Windows.Forms.Label
		Me.labTerrainAb = New System.Windows.Forms.Label
		Me.netLab = New System.Windows.Forms.Label
		Me.whiteLab = New System.Windows.Forms.Label
		Me.MainMenu1.SuspendLayout()
		Me.SuspendLayout()
		'
		'MainMenu1
		'
		Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuDisplay})
		Me.MainMenu1.Name = "MainMenu1"
		'
		'mnuFile
		'
		Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuFileItem_0, Me._mnuFileItem_1, Me._mnuFileItem_2, Me._mnuFileItem_3, Me._mnuFileItem_4, Me._mnuFileItem_5, Me._mnuFileItem_6, Me._mnuFileItem_7})
		Me.mnuFile.Name = "mnuFile"
		Me.mnuFile.Text = "ファイル(&F)"
		'
		'_mnuFileItem_0
		'
		Me._mnuFileItem_0.Name = "_mnuFileItem_0"
		Me._mnuFileItem_0.Text = "新規作成(&N)"
		'
		'_mnuFileItem_1
		'
		Me._mnuFileItem_1.Name = "_mnuFileItem_1"
		Me._mnuFileItem_1.Text = "開く(&O)..."
		'
		'_mnuFileItem_3
		'
		Me._mnuFileItem_3.Enabled = False
		Me._mnuFileItem_3.Name = "_mnuFileItem_3"
		Me._mnuFileItem_3.Text = "上書き保存(&S)"
		'
		'_mnuFileItem_4
		'
		Me._mnuFileItem_4.Name = "_mnuFileItem_4"
		Me._mnuFileItem_4.Text = "名前を付けて保存(&A)..."
		'
		'_mnuFileItem_5
		'
		Me._mnuFileItem_5.Name = "_mnuFileItem_5"
		Me._mnuFileItem_5.Text = "上部レイヤ描画イベントファイルの保存(&E)..."
		'
		'_mnuFileItem_7
		'
		Me._mnuFileItem_7.Name = "_mnuFileItem_7"
		Me._mnuFileItem_7.Text = "終了(&X)"
		'
		'mnuEdit
		'
		Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuEditItem_0, Me._mnuEditItem_1, Me._mnuEditItem_2, Me._mnuEditItem_3, Me._mnuEditItem_4, Me._mnuEditItem_5, Me._mnuEditItem_6, Me._mnuEditItem_7, Me._mnuEditItem_8})
		Me.mnuEdit.Name = "mnuEdit"
		Me.mnuEdit.Text = "編集(&E)"
		'
		'_mnuEditItem_0
		'
		Me._mnuEditItem_0.Enabled = False
		Me._mnuEditItem_0.Name = "_mnuEditItem_0"
		Me._mnuEditItem_0.Text = "元に戻す(&U)"
		'
		'_mnuEditItem_1
		'
		Me._mnuEditItem_1.Name = "_mnuEditItem_1"
		Me._mnuEditItem_1.Text = "エリアコピー(&C)"
		'
		'_mnuEditItem_2
		'
		Me._mnuEditItem_2.Enabled = False
		Me._mnuEditItem_2.Name = "_mnuEditItem_2"
		Me._mnuEditItem_2.Text = "エリア貼り付け(&P)"
		'
		'_mnuEditItem_3
		'
		Me._mnuEditItem_3.Name = "_mnuEditItem_3"
		Me._mnuEditItem_3.Text = "全体を塗りつぶす(&F)"
		'
		'_mnuEditItem_4
		'
		Me._mnuEditItem_4.Name = "_mnuEditItem_4"
		Me._mnuEditItem_4.Text = "マップサイズの変更(&M)..."
		'
		'_mnuEditItem_5
		'
		Me._mnuEditItem_5.Enabled = False
		Me._mnuEditItem_5.Name = "_mnuEditItem_5"
		Me._mnuEditItem_5.Text = "チップ消去(&D)"
		'
		'_mnuEditItem_7
		'
		Me._mnuEditItem_7.Checked = True
		Me._mnuEditItem_7.Enabled = False
		Me._mnuEditItem_7.Name = "_mnuEditItem_7"
		Me._mnuEditItem_7.Text = "下層レイヤ(&B)"
		'
		'_mnuEditItem_8
		'
		Me._mnuEditItem_8.Name = "_mnuEditItem_8"
		Me._mnuEditItem_8.Text = "上層レイヤ(&T)"
		'
		'mnuDisplay
		'
		Me.mnuDisplay.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuDisplayItem_1, Me._mnuDisplayItem_2, Me._mnuDisplayItem_3, Me._mnuDisplayItem_4, Me._mnuDisplayItem_5, Me._mnuDisplayItem_6, Me._mnuDisplayItem_7})
		Me.mnuDisplay.Name = "mnuDisplay"
		Me.mnuDisplay.Text = "表示(&V)"
		'
		'_mnuDisplayItem_1
		'
		Me._mnuDisplayItem_1.Name = "_mnuDisplayItem_1"
		Me._mnuDisplayItem_1.Text = "グリッド(&G)"
		'
		'_mnuDisplayItem_2
		'
		Me._mnuDisplayItem_2.Name = "_mnuDisplayItem_2"
		Me._mnuDisplayItem_2.Text = "座標(&C)"
		'
		'_mnuDisplayItem_3
		'
		Me._mnuDisplayItem_3.Name = "_mnuDisplayItem_3"
		Me._mnuDisplayItem_3.Text = "チップ番号(&N)"
		'
		'_mnuDisplayItem_4
		'
		Me._mnuDisplayItem_4.Name = "_mnuDisplayItem_4"
		Me._mnuDisplayItem_4.Text = "レイヤネット(&L)"
		'
		'_mnuDisplayItem_6
		'
		Me._mnuDisplayItem_6.Name = "_mnuDisplayItem_6"
		Me._mnuDisplayItem_6.Text = "ファイル番号順に並べる(&1)"
		'
		'_mnuDisplayItem_7
		'
		Me._mnuDisplayItem_7.Name = "_mnuDisplayItem_7"
		Me._mnuDisplayItem_7.Text = "SelectConfig.txtの順に並べる(&2)"
		'
		'picMain
		'
		Me.picMain.BackColor = System.Drawing.Color.White
		Me.picMain.Location = New System.Drawing.Point(8, 32)
		Me.picMain.Name = "picMain"
		Me.picMain.Size = New System.Drawing.Size(480, 480)
		'
		'VScroll_Renamed
		'
		Me.VScroll_Renamed.LargeChange = 15
		Me.VScroll_Renamed.Location = New System.Drawing.Point(488, 32)
		Me.VScroll_Renamed.Minimum = 1
		Me.VScroll_Renamed.Name = "VScroll_Renamed"
		Me.VScroll_Renamed.Size = New System.Drawing.Size(17, 480)
		'
		'HScroll_Renamed
		'
		Me.HScroll_Renamed.LargeChange = 15
		Me.HScroll_Renamed.Location = New System.Drawing.Point(8, 512)
		Me.HScroll_Renamed.Minimum = 1
		Me.HScroll_Renamed.Name = "HScroll_Renamed"
		Me.HScroll_Renamed.Size = New System.Drawing.Size(480, 17)
		'
		'guideLab
		'
		Me.guideLab.Location = New System.Drawing.Point(8, 536)
		Me.guideLab.Name = "guideLab"
		Me.guideLab.Size = New System.Drawing.Size(497, 24)
		Me.guideLab.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'picGlobalMap
		'
		Me.picGlobalMap.BackColor = System.Drawing.Color.White
		Me.picGlobalMap.Location = New System.Drawing.Point(512, 32)
		Me.picGlobalMap.Name = "picGlobalMap"
		Me.picGlobalMap.Size = New System.Drawing.Size(128, 128)
		'
		'saveButton
		'
		Me.saveButton.Enabled = False
		Me.saveButton.Location = New System.Drawing.Point(648, 32)
		Me.saveButton.Name = "saveButton"
		Me.saveButton.Size = New System.Drawing.Size(104, 24)
		Me.saveButton.Text = "保存"
		'
		'cmdUndo
		'
		Me.cmdUndo.Enabled = False
		Me.cmdUndo.Location = New System.Drawing.Point(648, 60)
		Me.cmdUndo.Name = "cmdUndo"
		Me.cmdUndo.Size = New System.Drawing.Size(104, 24)
		Me.cmdUndo.Text = "元に戻す"
		'
		'cmdCopy
		'
		Me.cmdCopy.Location = New System.Drawing.Point(648, 88)
		Me.cmdCopy.Name = "cmdCopy"
		Me.cmdCopy.Size = New System.Drawing.Size(104, 24)
		Me.cmdCopy.Text = "コピー"
		'
		'cmdPaste
		'
		Me.cmdPaste.Enabled = False
		Me.cmdPaste.Location = New System.Drawing.Point(648, 116)
		Me.cmdPaste.Name = "cmdPaste"
		Me.cmdPaste.Size = New System.Drawing.Size(104, 24)
		Me.cmdPaste.Text = "貼り付け"
		'
		'deleteButton
		'
		Me.deleteButton.Enabled = False
		Me.deleteButton.Location = New System.Drawing.Point(648, 144)
		Me.deleteButton.Name = "deleteButton"
		Me.deleteButton.Size = New System.Drawing.Size(104, 24)
		Me.deleteButton.Text = "チップ消去"
		'
		'gridButton
		'
		Me.gridButton.Location = New System.Drawing.Point(760, 32)
		Me.gridButton.Name = "gridButton"
		Me.gridButton.Size = New System.Drawing.Size(104, 24)
		Me.gridButton.Text = "グリッド"
		'
		'coodinateButton
		'
		Me.coodinateButton.Location = New System.Drawing.Point(760, 60)
		Me.coodinateButton.Name = "coodinateButton"
		Me.coodinateButton.Size = New System.Drawing.Size(104, 24)
		Me.coodinateButton.Text = "座標"
		'
		'numberButton
		'
		Me.numberButton.Location = New System.Drawing.Point(760, 88)
		Me.numberButton.Name = "numberButton"
		Me.numberButton.Size = New System.Drawing.Size(104, 24)
		Me.numberButton.Text = "チップ番号"
		'
		'layernetButton
		'
		Me.layernetButton.Location = New System.Drawing.Point(760, 116)
		Me.layernetButton.Name = "layernetButton"
		Me.layernetButton.Size = New System.Drawing.Size(104, 24)
		Me.layernetButton.Text = "レイヤネット"
		'
		'buttun_SelectConfig
		'
		Me.buttun_SelectConfig.Location = New System.Drawing.Point(760, 144)
		Me.buttun_SelectConfig.Name = "buttun_SelectConfig"
		Me.buttun_SelectConfig.Size = New System.Drawing.Size(104, 24)
		Me.buttun_SelectConfig.Text = "SelectConfig出力"
		Me.buttun_SelectConfig.Visible = False
		'
		'layerbaseButton
		'
		Me.layerbaseButton.BackColor = System.Drawing.Color.LightGreen
		Me.layerbaseButton.Enabled = False
		Me.layerbaseButton.Location = New System.Drawing.Point(512, 176)
		Me.layerbaseButton.Name = "layerbaseButton"
		Me.layerbaseButton.Size = New System.Drawing.Size(60, 24)
		Me.layerbaseButton.Text = "下層"
		'
		'layertopButton
		'
		Me.layertopButton.Location = New System.Drawing.Point(580, 176)
		Me.layertopButton.Name = "layertopButton"
		Me.layertopButton.Size = New System.Drawing.Size(60, 24)
		Me.layertopButton.Text = "上層"
		'
		'cboTerrainList
		'
		Me.cboTerrainList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboTerrainList.Location = New System.Drawing.Point(648, 176)
		Me.cboTerrainList.Name = "cboTerrainList"
		Me.cboTerrainList.Size = New System.Drawing.Size(216, 24)
		'
		'labChipType
		'
		Me.labChipType.Location = New System.Drawing.Point(512, 208)
		Me.labChipType.Name = "labChipType"
		Me.labChipType.Size = New System.Drawing.Size(192, 20)
		'
		'picTerrainBitmap
		'
		Me.picTerrainBitmap.Location = New System.Drawing.Point(512, 232)
		Me.picTerrainBitmap.Name = "picTerrainBitmap"
		Me.picTerrainBitmap.Size = New System.Drawing.Size(192, 256)
		'
		'cmdPrevPage
		'
		Me.cmdPrevPage.Location = New System.Drawing.Point(512, 492)
		Me.cmdPrevPage.Name = "cmdPrevPage"
		Me.cmdPrevPage.Size = New System.Drawing.Size(40, 24)
		Me.cmdPrevPage.Text = "<"
		'
		'labChipBitmap
		'
		Me.labChipBitmap.Location = New System.Drawing.Point(556, 492)
		Me.labChipBitmap.Name = "labChipBitmap"
		Me.labChipBitmap.Size = New System.Drawing.Size(104, 24)
		Me.labChipBitmap.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'cmdNextPage
		'
		Me.cmdNextPage.Location = New System.Drawing.Point(664, 492)
		Me.cmdNextPage.Name = "cmdNextPage"
		Me.cmdNextPage.Size = New System.Drawing.Size(40, 24)
		Me.cmdNextPage.Text = ">"
		'
		'picCurrent
		'
		Me.picCurrent.Location = New System.Drawing.Point(712, 232)
		Me.picCurrent.Name = "picCurrent"
		Me.picCurrent.Size = New System.Drawing.Size(32, 32)
		'
		'labTerrainType
		'
		Me.labTerrainType.Location = New System.Drawing.Point(712, 272)
		Me.labTerrainType.Name = "labTerrainType"
		Me.labTerrainType.Size = New System.Drawing.Size(152, 20)
		'
		'labTerrainCost
		'
		Me.labTerrainCost.Location = New System.Drawing.Point(712, 296)
		Me.labTerrainCost.Name = "labTerrainCost"
		Me.labTerrainCost.Size = New System.Drawing.Size(152, 20)
		'
		'labTerrainEva
		'
		Me.labTerrainEva.Location = New System.Drawing.Point(712, 320)
		Me.labTerrainEva.Name = "labTerrainEva"
		Me.labTerrainEva.Size = New System.Drawing.Size(152, 20)
		'
		'labTerrainDamage
		'
		Me.labTerrainDamage.Location = New System.Drawing.Point(712, 344)
		Me.labTerrainDamage.Name = "labTerrainDamage"
		Me.labTerrainDamage.Size = New System.Drawing.Size(152, 20)
		'
		'labTerrainAb
		'
		Me.labTerrainAb.Location = New System.Drawing.Point(712, 368)
		Me.labTerrainAb.Name = "labTerrainAb"
		Me.labTerrainAb.Size = New System.Drawing.Size(152, 120)
		'
		'netLab
		'
		Me.netLab.Name = "netLab"
		Me.netLab.Size = New System.Drawing.Size(32, 32)
		Me.netLab.Visible = False
		'
		'whiteLab
		'
		Me.whiteLab.Name = "whiteLab"
		Me.whiteLab.Size = New System.Drawing.Size(32, 32)
		Me.whiteLab.Visible = False
		'
		'frmMain
		'
		Me.ClientSize = New System.Drawing.Size(872, 568)
		Me.Controls.Add(Me.whiteLab)
		Me.Controls.Add(Me.netLab)
		Me.Controls.Add(Me.labTerrainAb)
		Me.Controls.Add(Me.labTerrainDamage)
		Me.Controls.Add(Me.labTerrainEva)
		Me.Controls.Add(Me.labTerrainCost)
		Me.Controls.Add(Me.labTerrainType)
		Me.Controls.Add(Me.picCurrent)
		Me.Controls.Add(Me.cmdNextPage)
		Me.Controls.Add(Me.labChipBitmap)
		Me.Controls.Add(Me.cmdPrevPage)
		Me.Controls.Add(Me.picTerrainBitmap)
		Me.Controls.Add(Me.labChipType)
		Me.Controls.Add(Me.cboTerrainList)
		Me.Controls.Add(Me.layertopButton)
		Me.Controls.Add(Me.layerbaseButton)
		Me.Controls.Add(Me.buttun_SelectConfig)
		Me.Controls.Add(Me.layernetButton)
		Me.Controls.Add(Me.numberButton)
		Me.Controls.Add(Me.coodinateButton)
		Me.Controls.Add(Me.gridButton)
		Me.Controls.Add(Me.deleteButton)
		Me.Controls.Add(Me.cmdPaste)
		Me.Controls.Add(Me.cmdCopy)
		Me.Controls.Add(Me.cmdUndo)
		Me.Controls.Add(Me.saveButton)
		Me.Controls.Add(Me.picGlobalMap)
		Me.Controls.Add(Me.guideLab)
		Me.Controls.Add(Me.HScroll_Renamed)
		Me.Controls.Add(Me.VScroll_Renamed)
		Me.Controls.Add(Me.picMain)
		Me.Controls.Add(Me.MainMenu1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MainMenuStrip = Me.MainMenu1
		Me.MaximizeBox = False
		Me.Name = "frmMain"
		Me.Text = "ＭapＥditorＬayerＴype"
		Me.mnuDisplayItem = New System.Windows.Forms.ToolStripMenuItem() {Nothing, Me._mnuDisplayItem_1, Me._mnuDisplayItem_2, Me._mnuDisplayItem_3, Me._mnuDisplayItem_4, Nothing, Me._mnuDisplayItem_6, Me._mnuDisplayItem_7}
		Me.MainMenu1.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
End Class
