Option Strict Off
Option Explicit On
''' <summary>
''' The main window. Its handlers call MapEdit's subs and keep no state of their own; they do
''' nothing while IsGUILocked or RefreshBlock is set.
''' </summary>
Friend Class frmMain
	'上層レイヤの白を透過させる描画設定
	Private TopAttr As New System.Drawing.Imaging.ImageAttributes
	''' <summary>
	''' A small 7-point font, shared by the cell coordinate labels on the map and the chip numbers
	''' in the chip window.
	''' </summary>
	Private SmallFont As New System.Drawing.Font("MS UI Gothic", 7.0!)

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		Dim G As System.Drawing.Graphics
		Dim i As Short

		' White is both the low and the high end of the colour key. Only pure white pixels become
		' transparent when TopAttr is passed to DrawImage, so white on the top layer lets the base
		' layer show through.
		TopAttr.SetColorKey(System.Drawing.Color.White, System.Drawing.Color.White)

		'空のチップ用の白画像と網目画像
		whiteLab.Image = New System.Drawing.Bitmap(32, 32)
		' whiteLab gets a plain 32×32 white tile. netLab below gets the same tile with a silver
		' mesh.
		G = System.Drawing.Graphics.FromImage(whiteLab.Image)
		G.Clear(System.Drawing.Color.White)
		netLab.Image = New System.Drawing.Bitmap(32, 32)
		G = System.Drawing.Graphics.FromImage(netLab.Image)
		G.Clear(System.Drawing.Color.White)
		' i takes 0, 8, 16 and 24. That draws four vertical and four horizontal lines, an 8-pixel
		' mesh, and no line on the far edge at 32.
		For i = 0 To 31 Step 8
			G.DrawLine(System.Drawing.Pens.Silver, i, 0, i, 31)
			G.DrawLine(System.Drawing.Pens.Silver, 0, i, 31, i)
		Next i
	End Sub

	'=========================================================================
	'       描画
	'=========================================================================

	'マップ画面：下層レイヤの上に上層レイヤ、グリッド、座標、コピー領域の枠
	Private Sub picMain_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles picMain.Paint
		Dim G As System.Drawing.Graphics = eventArgs.Graphics
		Dim DrawRect As New System.Drawing.Rectangle(0, 0, MainWindowWidth, MainWindowHeight)
		Dim X As Short, Y As Short

		' MapX and MapY are the 1-based top-left visible cell. The source rectangle starts at
		' 32*(MapX-1): with MapX=6 it begins at pixel 160. A MainWindowWidth × MainWindowHeight
		' block is copied without scaling.
		G.DrawImage(MapBitmapField_Base, DrawRect, 32 * (MapX - 1), 32 * (MapY - 1), MainWindowWidth, MainWindowHeight, System.Drawing.GraphicsUnit.Pixel)
		' The top layer must be drawn after the base layer, through TopAttr, so that its white
		' areas stay see-through.
		G.DrawImage(MapBitmapField_Top, DrawRect, 32 * (MapX - 1), 32 * (MapY - 1), MainWindowWidth, MainWindowHeight, System.Drawing.GraphicsUnit.Pixel, TopAttr)
		' The grid is drawn over all 15×15 visible slots, even past the map edge. Coordinate
		' labels appear only for cells inside MapWidth × MapHeight. A label shows 1-based map
		' coordinates: with MapX=6, the leftmost column reads "6,…".
		For X = 0 To 14
			For Y = 0 To 14
				If GridConfig Then G.DrawRectangle(System.Drawing.Pens.Gray, 32 * X, 32 * Y, 32, 32)
				If CoodinateConfig And MapX + X <= MapWidth And MapY + Y <= MapHeight Then
					G.DrawString((MapX + X) & "," & (MapY + Y), SmallFont, System.Drawing.Brushes.Black, 32 * X, 32 * Y)
				End If
			Next Y
		Next X
		' The frame is drawn only while a drag is in progress. Min and Abs normalise the corners
		' so a drag in any direction works. For example, X1=8, X2=5 and MapX=3 give a left edge of
		' 32*(5-3)=64 and a width of 32*4=128.
		If GUIMode = "領域選択" And IsDragging Then
			G.DrawRectangle(System.Drawing.Pens.Red, 32 * (Math.Min(SelectedAreaX1, SelectedAreaX2) - MapX), 32 * (Math.Min(SelectedAreaY1, SelectedAreaY2) - MapY), 32 * (Math.Abs(SelectedAreaX2 - SelectedAreaX1) + 1), 32 * (Math.Abs(SelectedAreaY2 - SelectedAreaY1) + 1))
		End If
	End Sub

	'全体マップ：マップ全体を縮小し、表示中の15×15の枠を描く
	Private Sub picGlobalMap_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles picGlobalMap.Paint
		Dim G As System.Drawing.Graphics = eventArgs.Graphics
		Dim DrawRect As New System.Drawing.Rectangle(0, 0, 128, 128)

		' MapWidth=0 means no map is loaded. The early exit also avoids dividing by zero in the
		' frame below.
		If MapWidth = 0 Then Exit Sub
		' The whole map bitmap area is scaled down into a 128×128 box.
		G.DrawImage(MapBitmapField_Base, DrawRect, 0, 0, MapWindowWidth, MapWindowHeight, System.Drawing.GraphicsUnit.Pixel)
		G.DrawImage(MapBitmapField_Top, DrawRect, 0, 0, MapWindowWidth, MapWindowHeight, System.Drawing.GraphicsUnit.Pixel, TopAttr)
		' The view frame uses integer division. With MapWidth=30 and MapX=6, the left edge is
		' 128*5\30=21 and the width is 128*15\30=64.
		G.DrawRectangle(System.Drawing.Pens.Red, 128 * (MapX - 1) \ MapWidth, 128 * (MapY - 1) \ MapHeight, 128 * 15 \ MapWidth, 128 * 15 \ MapHeight)
	End Sub

	'地形選択ウィンドウ：チップ、グリッド、チップ番号（NO_FILEは空き）
	Private Sub picTerrainBitmap_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles picTerrainBitmap.Paint
		Dim G As System.Drawing.Graphics = eventArgs.Graphics
		Dim X As Short, Y As Short

		' The chip bitmap is drawn into 192×256 pixels, matching the 32-pixel slots and the
		' 192/256 bounds that the mouse handlers test.
		G.DrawImage(TerrainBitmapField, New System.Drawing.Rectangle(0, 0, 192, 256))
		For X = 0 To SELECT_WINDOW_X - 1
			For Y = 0 To SELECT_WINDOW_Y - 1
				If GridConfig Then G.DrawRectangle(System.Drawing.Pens.Gray, 32 * X, 32 * Y, 32, 32)
				' And and AndAlso share a precedence and are evaluated left to right.
				' GetTerrainChipNumber is therefore queried only after the switch, the refresh
				' block and the non-empty list have all passed.
				If NumberConfig And Not RefreshBlock And cboTerrainList.Items.Count > 0 AndAlso TC.GetTerrainChipNumber(X, Y) <> NO_FILE Then
					G.DrawString(TC.GetTerrainChipNumber(X, Y), SmallFont, System.Drawing.Brushes.Black, 32 * X, 32 * Y)
				End If
			Next Y
		Next X
	End Sub

	Private Sub picCurrent_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles picCurrent.Paint
		' The chip currently chosen for painting, scaled to 32×32.
		eventArgs.Graphics.DrawImage(CurrentBitmapField, New System.Drawing.Rectangle(0, 0, 32, 32))
	End Sub

	'ガイドの下に進行状況のバーを描く
	Private Sub guideLab_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles guideLab.Paint
		' The bar is 4 pixels high and sits 2 pixels above the label's bottom edge. It starts at
		' Loading.X and is Loading.Size wide.
		If Loading.Visible Then eventArgs.Graphics.FillRectangle(System.Drawing.Brushes.SteelBlue, Loading.X, guideLab.Height - 6, Loading.Size, 4)
	End Sub

	'=========================================================================
	'       マップ画面の操作
	'=========================================================================

	''' <summary>
	''' The map cell under the mouse, counted from 1 and offset by MapX, MapY. False off the map.
	''' </summary>
	Private Function MapCell(ByVal eventArgs As System.Windows.Forms.MouseEventArgs, ByRef X As Short, ByRef Y As Short) As Boolean
		' X and Y are set before the bounds test, so callers receive them even when False is
		' returned. Example: eventArgs.X=70 with MapX=6 gives 70\32+6=8.
		X = eventArgs.X \ 32 + MapX
		Y = eventArgs.Y \ 32 + MapY
		' The result is True only when the point lies inside the visible view and the cell lies
		' within the map size.
		MapCell = eventArgs.X >= 0 And eventArgs.Y >= 0 And eventArgs.X < MainWindowWidth And eventArgs.Y < MainWindowHeight And X <= MapWidth And Y <= MapHeight
	End Function

	Private Sub picMain_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picMain.MouseDown
		Dim X As Short, Y As Short
		If IsGUILocked Or RefreshBlock Then Exit Sub
		' Only the left button acts, and only on a cell of the map.
		If eventArgs.Button <> System.Windows.Forms.MouseButtons.Left Or Not MapCell(eventArgs, X, Y) Then Exit Sub

		' The empty mode paints cells, "領域選択" selects an area to copy, and "ペースト先選択" picks where
		' to paste.
		Select Case GUIMode
			Case ""
				' The pressed cell is painted at once, so a single click paints one cell.
				' IsDragging lets MouseMove keep painting.
				IsDragging = True
				SelectedX = X
				SelectedY = Y
				ChangeTerrain(X, Y)
			Case "領域選択"
				IsDragging = True
				' All four corners are set to the pressed cell, so a click with no movement
				' selects one cell. Corner 1 then stays fixed as the anchor.
				SelectedAreaX1 = X
				SelectedAreaY1 = Y
				SelectedAreaX2 = X
				SelectedAreaY2 = Y
				picMain.Refresh()
			Case "ペースト先選択"
				SelectedAreaX1 = X
				SelectedAreaY1 = Y
				' A paste needs no drag: the bottom-right corner is the click plus the copied
				' width and height.
				SelectedAreaX2 = X + SelectedAreaW
				SelectedAreaY2 = Y + SelectedAreaH
				PasteSelectedArea()
		End Select
	End Sub

	'ドラッグ中は新しく入ったセルを塗る、または選択範囲を広げる
	Private Sub picMain_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picMain.MouseMove
		Dim X As Short, Y As Short
		If IsGUILocked Or RefreshBlock Or Not IsDragging Then Exit Sub
		' Moves off the map leave the painted cell or the selection where it was.
		If Not MapCell(eventArgs, X, Y) Then Exit Sub

		' Painting happens only when the cursor enters a new cell, so a cell is not repainted on
		' every move. The old cell is kept in PrevSelectedX/Y before it is replaced.
		If GUIMode = "" And (X <> SelectedX Or Y <> SelectedY) Then
			PrevSelectedX = SelectedX
			PrevSelectedY = SelectedY
			SelectedX = X
			SelectedY = Y
			ChangeTerrain(X, Y)
		ElseIf GUIMode = "領域選択" And (X <> SelectedAreaX2 Or Y <> SelectedAreaY2) Then
			' Only corner 2 follows the mouse; corner 1 stays where the drag began.
			SelectedAreaX2 = X
			SelectedAreaY2 = Y
			picMain.Refresh()
		End If
	End Sub

	Private Sub picMain_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picMain.MouseUp
		If IsGUILocked Or RefreshBlock Or Not IsDragging Then Exit Sub
		' Any button release ends the drag. IsDragging is cleared before Refresh, so the repaint
		' no longer draws the red selection frame.
		IsDragging = False
		If GUIMode = "領域選択" Then
			CopySelectedArea()
			picMain.Refresh()
		End If
	End Sub

	Private Sub HScroll_Renamed_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HScroll_Renamed.ValueChanged
		If IsGUILocked Or RefreshBlock Then Exit Sub
		' The scrollbar value is used directly as the 1-based leftmost column. Both the map view
		' and the overview frame are repainted.
		MapX = HScroll_Renamed.Value
		picMain.Refresh()
		picGlobalMap.Refresh()
	End Sub

	Private Sub VScroll_Renamed_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VScroll_Renamed.ValueChanged
		If IsGUILocked Or RefreshBlock Then Exit Sub
		MapY = VScroll_Renamed.Value
		picMain.Refresh()
		picGlobalMap.Refresh()
	End Sub

	'=========================================================================
	'       地形とチップの選択
	'=========================================================================

	Private Sub cboTerrainList_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboTerrainList.SelectedIndexChanged
		If IsGUILocked Or RefreshBlock Then Exit Sub
		' A different terrain type always starts on its first page.
		CurrentPage = 0
		TC.SelectTerrainType(CStr(cboTerrainList.SelectedItem))
	End Sub

	'ページ送り（両端で折り返す）
	Private Sub cmdPage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrevPage.Click, cmdNextPage.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		' The page step is -1 for the previous-page button and 1 for the next. CurrentTerrain
		' indexes the combo items to find the current type.
		TC.SelectTerrainType(CStr(cboTerrainList.Items(CurrentTerrain)), IIf(eventSender Is cmdPrevPage, -1, 1))
	End Sub

	''' <summary>
	''' A click picks the chip in that slot; in area selection a drag selects slots counted from 1.
	''' </summary>
	Private Sub picTerrainBitmap_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picTerrainBitmap.MouseDown
		' The slot under the mouse is computed before the guard, by 32-pixel division.
		Dim X As Short = eventArgs.X \ 32, Y As Short = eventArgs.Y \ 32
		If IsGUILocked Or RefreshBlock Or eventArgs.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub

		If GUIMode = "領域選択" Then
			' Slots are stored counted from 1, so a zero SelectedAreaX1 can stand for "nothing
			' pressed" in MouseUp.
			SelectedAreaX1 = X + 1
			SelectedAreaY1 = Y + 1
			SelectedAreaX2 = X + 1
			SelectedAreaY2 = Y + 1
		ElseIf TC.GetTerrainChipNumber(X, Y) <> NO_FILE Then
			TC.SelectTerrain(CurrentTerrain, TC.GetTerrainChipNumber(X, Y))
		End If
	End Sub

	Private Sub picTerrainBitmap_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picTerrainBitmap.MouseMove
		If IsGUILocked Or RefreshBlock Or GUIMode <> "領域選択" Or eventArgs.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub
		' Positions outside the 192×256 chip area are ignored, keeping corner 2 on a real slot.
		If eventArgs.X < 0 Or eventArgs.Y < 0 Or eventArgs.X >= 192 Or eventArgs.Y >= 256 Then Exit Sub
		SelectedAreaX2 = eventArgs.X \ 32 + 1
		SelectedAreaY2 = eventArgs.Y \ 32 + 1
	End Sub

	Private Sub picTerrainBitmap_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picTerrainBitmap.MouseUp
		' Nothing is copied unless a slot was pressed, which leaves SelectedAreaX1 non-zero.
		If IsGUILocked Or RefreshBlock Or GUIMode <> "領域選択" Or SelectedAreaX1 = 0 Then Exit Sub
		CopySelectedChipArea()
	End Sub

	'=========================================================================
	'       ボタンとメニュー
	'=========================================================================

	Private Sub cmdUndo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUndo.Click, _mnuEditItem_0.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		RestoreImage()
	End Sub

	Private Sub cmdCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCopy.Click, _mnuEditItem_1.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		AreaCopyStart()
	End Sub

	Private Sub cmdPaste_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPaste.Click, _mnuEditItem_2.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		AreaPasteStart()
	End Sub

	Private Sub _mnuEditItem_3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _mnuEditItem_3.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		FillAllMap()
	End Sub

	Private Sub _mnuEditItem_4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _mnuEditItem_4.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		ChangeMapSize()
	End Sub

	Private Sub deleteButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles deleteButton.Click, _mnuEditItem_5.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		LayerDeleteStart()
	End Sub

	''' <summary>
	''' Both layer buttons and both menu items call the same LayerChange, which switches to the
	''' other layer whichever control was clicked.
	''' </summary>
	Private Sub layerButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles layerbaseButton.Click, layertopButton.Click, _mnuEditItem_7.Click, _mnuEditItem_8.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		LayerChange()
	End Sub

	Private Sub gridButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles gridButton.Click, _mnuDisplayItem_1.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		GridChange()
	End Sub

	Private Sub coodinateButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles coodinateButton.Click, _mnuDisplayItem_2.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		CoodinateChange()
	End Sub

	Private Sub numberButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles numberButton.Click, _mnuDisplayItem_3.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		ChipNumberChange()
	End Sub

	Private Sub layernetButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles layernetButton.Click, _mnuDisplayItem_4.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		LayerNetChange()
	End Sub

	''' <summary>
	''' Item 6 lays the chip window out by file number, item 7 by SelectConfig.txt; the chosen one
	''' is checked and disabled.
	''' </summary>
	Private Sub _mnuDisplayItem_6_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _mnuDisplayItem_6.Click, _mnuDisplayItem_7.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		' The item that raised the event decides the layout. The chosen item is checked and
		' disabled so it cannot be picked again, and the other item is re-enabled.
		SelectTypeConfig = eventSender Is _mnuDisplayItem_7
		_mnuDisplayItem_6.Checked = Not SelectTypeConfig
		_mnuDisplayItem_6.Enabled = SelectTypeConfig
		_mnuDisplayItem_7.Checked = SelectTypeConfig
		_mnuDisplayItem_7.Enabled = Not SelectTypeConfig
		' The choice is saved at once. The chip window is then rebuilt from page 0 in the new
		' layout.
		SaveIni()
		CurrentPage = 0
		TC.SelectTerrainType(CStr(cboTerrainList.Items(CurrentTerrain)))
	End Sub

	Private Sub buttun_SelectConfig_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles buttun_SelectConfig.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		SaveSelectConfig()
	End Sub

	'=========================================================================
	'       ファイル
	'=========================================================================

	Private Sub _mnuFileItem_0_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _mnuFileItem_0.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		NewFileEdit()
	End Sub

	Private Sub _mnuFileItem_1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _mnuFileItem_1.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		OpenMapFile()
	End Sub

	Private Sub saveButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles saveButton.Click, _mnuFileItem_3.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		OverFileSave()
	End Sub

	Private Sub _mnuFileItem_4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _mnuFileItem_4.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		RenameFileSave()
	End Sub

	Private Sub _mnuFileItem_5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _mnuFileItem_5.Click
		If IsGUILocked Or RefreshBlock Then Exit Sub
		SaveLayerDrawEve()
	End Sub

	Private Sub _mnuFileItem_7_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _mnuFileItem_7.Click
		' Me.Close raises FormClosing, so exiting from the menu goes through the same save prompt.
		Me.Close()
	End Sub

	'閉じる前に変更の保存を確認し、キャンセルなら閉じない
	Private Sub frmMain_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		' The window closes only when OverFileSave returns True.
		If Not OverFileSave(1) Then eventArgs.Cancel = True
	End Sub
End Class
