' Holds the editor's shared state and the routines that act on it. The map is kept in MapData as
' two layers of cells, each cell a terrain type and a chip number. SavedMapData is the undo copy,
' and one bitmap per layer draws each cell at 32 pixels. Main reads the settings, shows frmMain,
' and either loads the file named on the command line or builds an empty 20×20 map. The file
' routines read and write a text format in which the version number after the header decides
' whether a top-layer block follows. ChangeTerrain, FillAllMap and PasteSelectedArea call
' SaveImage before writing MapData, SetupBackground rebuilds the layer bitmaps from MapData, and
' CopyAreaClear resets the changed flag after a load, a save or a new map.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Module MapEdit

	'メインフォーム
	Public MainForm As System.Windows.Forms.Form

	'-----------------------------------
	'GUIモード
	Public GUIMode As String

	'ドラッグしているかどうか
	Public IsDragging As Boolean

	'上位レイヤーの編集を行ったことがあるかどうか
	Public IsTopEdited As Boolean

	'GUIがロックされているかどうか
	Public IsGUILocked As Boolean

	'編集済みかどうか
	Public IsChanged As Boolean

	'マップファイル名
	Public MapFileName As String

	'ビットマップのパス
	Public MapBitmapPath As String
	'データのパス
	Public MapDataPath As String

	'マップサイズ
	Public MapWidth As Short
	''' <summary>
	''' Map size in cells. Every MapData loop runs from 1 to these bounds, so index 0 of each axis
	''' is allocated by ReDim but never drawn, saved or loaded.
	''' </summary>
	Public MapHeight As Short
	''' <summary>
	''' 480 pixels is 15 cells of 32, the same 15 that SetMapSize subtracts when it sets the
	''' scrollbar maxima.
	''' </summary>
	Public Const MainWindowWidth As Short = 480
	Public Const MainWindowHeight As Short = 480
	''' <summary>
	''' Whole-map size in pixels (32 per cell), set by SetMapSize. SaveImage and RestoreImage use it
	''' as the rectangle they copy between the map and save bitmaps.
	''' </summary>
	Public MapWindowWidth As Short
	Public MapWindowHeight As Short

	'メインウィンドウのマップ座標
	Public MapX As Short '左上の座標
	''' <summary>
	''' 1-based cell shown at the top-left of the main view. SetMapSize resets it to 1,1, and
	''' RefreshScreen copies it into the scrollbars.
	''' </summary>
	Public MapY As Short

	'選択しているレイヤーに応じた地形情報のオフセット
	Public CurrentTerrain As Short

	'地形ビットナンバー
	Public CurrentBitmap As Short

	'選択ナンバー
	Public SelectedTerrain As Short

	'-----------------------------------
	'コピー領域用座標
	Public SelectedAreaX1 As Short
	''' <summary>
	''' Corners of a selection in 1-based cells, with 0 meaning none. The copy routines swap the
	''' corners so that X1 &lt;= X2 and Y1 &lt;= Y2. PasteSelectedArea writes into the cells from
	''' X1,Y1 through X2,Y2.
	''' </summary>
	Public SelectedAreaY1 As Short
	Public SelectedAreaX2 As Short
	Public SelectedAreaY2 As Short

	'コピー領域のデータ
	Public SelectedAreaData(,,) As Short

	'コピー領域のサイズ
	Public SelectedAreaW As Short
	''' <summary>
	''' W and H are corner differences, not counts. For columns 2 through 4, W is 2, and
	''' SelectedAreaData is sized 0..W, so it holds the 3 columns.
	''' </summary>
	Public SelectedAreaH As Short

	'ドラッグしている時の前に選択された座標
	Public SelectedX As Short
	Public SelectedY As Short

	'その一つ前に選択された座標
	Public PrevSelectedX As Short
	Public PrevSelectedY As Short

	'マップデータ
	Public MapData(,,,) As Short

	'保存用マップデータ
	Public SavedMapData(,,,) As Short

	Public Const MAX_TERRAIN_DATA_NUM As Short = 2000 '地形データ最大数
	Public Const DEFAULT_LEVEL As Short = -1000

	Public ScenarioPath As String
	Public SRCPath As String

	'-----------------------------------
	'初期設定ファイルスイッチ
	Public GridConfig As Boolean
	''' <summary>
	''' These five switches are read from the settings at start-up and are all set True if that read
	''' fails. Each toggle routine below flips one of them and calls SaveIni straight away.
	''' </summary>
	Public CoodinateConfig As Boolean
	Public NumberConfig As Boolean
	Public LayerNetConfig As Boolean
	Public SelectTypeConfig As Boolean

	'レイヤー
	Public Const LAYER_BASE As Short = 0
	''' <summary>
	''' First index of MapData and SavedMapData. Only these two values exist, and every layer loop
	''' runs from LAYER_BASE to LAYER_TOP.
	''' </summary>
	Public Const LAYER_TOP As Short = 1

	'マップデータ構造
	Public Const TERRAIN_TYPE As Short = 0
	''' <summary>
	''' Last index of a cell: slot 0 holds the terrain type id and slot 1 holds the chip number.
	''' </summary>
	Public Const TERRAIN_NUM As Short = 1

	'地形情報関連
	Public Const TER_SLCT_SIZE As Short = 48

	'MAPファイル用電子シール
	Public Const MAP_TYPE_VER1 As Short = 1 '1.94〜の形式
	''' <summary>
	''' Besides tagging the format, these values are used as 1-based FilterIndex positions in
	''' MAPSAVE_FILTER and as indexes into TITLE_VER_STR. MapFileVer holds one of them as a string.
	''' </summary>
	Public Const MAP_TYPE_VER2 As Short = 2 '2.2〜の形式
	Public Const MAP_TYPE_VER3 As Short = 3 '2.3〜の形式
	''' <summary>
	''' LoadMapData reads a top-layer block only when the version number is at least this value.
	''' SaveMapData writes this value for the layered format and 20100 for the layerless one, so a
	''' 20100 file loads as MAP_TYPE_VER2 with no top layer.
	''' </summary>
	Public Const MAP_VERSION As Short = 20300

	'MAP作成時ファイルエラー設定
	Public Const NO_FILE As Short = 10000

	'MAP作成時マップチップ未変更エラー設定
	Public Const NO_CHANGE As Short = 10001

	''' <summary>
	''' The chip picker is 6 cells wide and 8 high, which matches TerrainBitmapField at 192×256
	''' pixels. A map counts as a picker layout only when its size is a multiple of 6×8.
	''' </summary>
	Public Const SELECT_WINDOW_X As Short = 6
	Public Const SELECT_WINDOW_Y As Short = 8

	'地形選択アイコンのID構造
	Public Const TERRAIN_ID As Short = 0
	Public Const TERRAIN_ORGNUM As Short = 1

	'GUIによるマップ編集中かどうか
	Public Const MODE_INITIALIZE As Short = 1

	'初期設定用スイッチ状態
	Public Const CHECK_OFF As Short = 0
	Public Const CHECK_ON As Short = 1

	''' <summary>
	''' Three entries in the same order as MAP_TYPE_VER1 through VER3, so a dialog's FilterIndex can
	''' be stored straight into MapFileVer.
	''' </summary>
	Public Const MAPSAVE_FILTER As String = "2.0以前の形式 (*.map)|*.map|2.2系列用形式(レイヤなし)(*.map)|*.map|2.3以降用形式(レイヤあり) (*.map)|*.map"

	Public Const VK_LBUTTON As Integer = 1
	Public Const VK_RBUTTON As Integer = 2

	'ステータス用レイヤー選択ロード
	Public Loading As LoadingTable

	'マップデータバージョン(デフォルト）
	Public MapDataVersion As Integer

	Public Const INVALID_HANDLE_VALUE As Integer = -1
	Public Const MAX_PATH As Short = 256

	Public Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As POINTAPI) As Integer
	Public Declare Function ScreenToClient Lib "user32" (ByVal hwnd As Integer, ByRef lpPoint As POINTAPI) As Integer
	Public Declare Function GetForegroundWindow Lib "user32" () As Integer

	'リフレッシュブロック
	Public RefreshBlock As Boolean = False

	''' <summary>
	''' Kept as the string "1", "2" or "3". With Option Strict Off it is compared directly with the
	''' numeric MAP_TYPE constants, and it is converted with CInt for FilterIndex and for the title
	''' text.
	''' </summary>
	Public MapFileVer As String = CStr(MAP_TYPE_VER3)

	''' <summary>
	''' Starting folder for the open and save dialogs. SaveMapData replaces it with the folder of
	''' each file it writes.
	''' </summary>
	Public MapPath As String = "" 'map保存用フォルダ
	Public MapPath_old As String = "" 'map保存用フォルダ（古い）

	'現在選択中のタブのページ
	Public CurrentPage As Short = 0

	'現在選択されているレイヤー
	Public CurrentLayer As Short = 0

	'地形データリスト
	Public TDList As New TerrainDataList

	'地形データのためのコンテナ
	Public TC As New TerrainContainer

	Public AppPath As String = My.Application.Info.DirectoryPath

	'詳細設定の中のみ読み込まれる設定値
	Public ConfigEditConfig As Boolean = False

	'現在選択中の地形画像
	Public CurrentBitmapField As New System.Drawing.Bitmap(32, 32)

	'テンポラリの地形画像
	Public TmpBitmapField As New System.Drawing.Bitmap(32, 32)

	'メインウィンドウとグローバルマップのための画像
	Public MainBitmapField_Base As New System.Drawing.Bitmap(MainWindowWidth, MainWindowHeight)
	Public MainBitmapField_Top As New System.Drawing.Bitmap(MainWindowWidth, MainWindowHeight)

	'セーブ用画像
	Public SaveBitmapField_Base As New System.Drawing.Bitmap(1600, 1600)
	''' <summary>
	''' 1600 pixels is 50 cells of 32. SaveImage copies the map rectangle of each layer in here, and
	''' RestoreImage copies it back.
	''' </summary>
	Public SaveBitmapField_Top As New System.Drawing.Bitmap(1600, 1600)

	'1600×1600のマップのための画像
	Public MapBitmapField_Base As New System.Drawing.Bitmap(1600, 1600)
	''' <summary>
	''' Working image of each layer. Cell X,Y is drawn at pixel 32*(X-1), 32*(Y-1).
	''' </summary>
	Public MapBitmapField_Top As New System.Drawing.Bitmap(1600, 1600)

	'グローバルマップ用テンポラリ画像
	Public GlobalBitmapField As New System.Drawing.Bitmap(128, 128)

	'選択部分用のテンポラリ画像
	Public SelectedBitmapField As New System.Drawing.Bitmap(480, 480)

	'地形選択ウィンドウ用テンポラリ画像
	Public TerrainBitmapField As New System.Drawing.Bitmap(192, 256)

	'初期設定ファイル
	Public IniData As New Hashtable

	'タイトル表示用の文字列
	Public TITLE_VER_STR(3) As String
	''' <summary>
	''' Index 0 of TITLE_VER_STR is never filled; indexes 1 to 3 line up with the values of
	''' MapFileVer.
	''' </summary>
	Public TITLE_EDIT_STR(1) As String

	Public Sub Main()
		Dim fname As String
		Static TitleStartTime As Integer
		Static WaitSecond As Integer

		'起動時刻を記録
		TitleStartTime = GetTickCount()

		' The splash is shown before the settings and the map are loaded, and the start time is
		' taken first, so the wait at the end can keep the splash up for at least 2000 ms in
		' total.
		Title.Show()
		Title.Refresh()
		TITLE_VER_STR(1) = "SRC2.0以前形式"
		TITLE_VER_STR(2) = "SRC2.2系列形式"
		TITLE_VER_STR(3) = "レイヤ情報付き形式"
		TITLE_EDIT_STR(0) = ""
		TITLE_EDIT_STR(1) = "(編集済み)"

		' The lock stays on until the first map has been built or loaded, and is released just
		' before the splash timer.
		IsGUILocked = True
		Loading.Visible = False

		'=========================================================================
		'       初期設定の読み込み
		'=========================================================================

		If Not ReadIni() Then
			'初期設定ファイルが読み込めなかった場合は一部の機能をオンに
			GridConfig = True
			CoodinateConfig = True
			NumberConfig = True
			LayerNetConfig = True
			SelectTypeConfig = True
			' SaveIni runs after all five fallback values have been set True, so it sees the
			' switches in that state.
			SaveIni()
		End If
		On Error GoTo 0

		'-------------------------------------------------------------------------

		'frmMainの表示
		frmMain.Show()

		' Each block brings a menu check mark and a button colour into line with its switch.
		' Display menu items 1 to 4 go with grid, coordinates, chip numbers and layer net.
		' Assigning the switch back to its own value leaves it unchanged.
		If GridConfig = False Then
			frmMain.mnuDisplayItem(1).Checked = False
			frmMain.gridButton.BackColor = System.Drawing.SystemColors.Control
			GridConfig = False
		Else
			frmMain.mnuDisplayItem(1).Checked = True
			frmMain.gridButton.BackColor = System.Drawing.Color.LightGreen
			GridConfig = True
		End If

		If CoodinateConfig = False Then
			frmMain.mnuDisplayItem(2).Checked = False
			frmMain.coodinateButton.BackColor = System.Drawing.SystemColors.Control
			CoodinateConfig = False
		Else
			frmMain.mnuDisplayItem(2).Checked = True
			frmMain.coodinateButton.BackColor = System.Drawing.Color.LightGreen
			CoodinateConfig = True
		End If

		If NumberConfig = False Then
			frmMain.mnuDisplayItem(3).Checked = False
			frmMain.numberButton.BackColor = System.Drawing.SystemColors.Control
			NumberConfig = False
		Else
			frmMain.mnuDisplayItem(3).Checked = True
			frmMain.numberButton.BackColor = System.Drawing.Color.LightGreen
			NumberConfig = True
		End If

		If LayerNetConfig = False Then
			frmMain.mnuDisplayItem(4).Checked = False
			frmMain.layernetButton.BackColor = System.Drawing.SystemColors.Control
			LayerNetConfig = False
		Else
			frmMain.mnuDisplayItem(4).Checked = True
			frmMain.layernetButton.BackColor = System.Drawing.Color.LightGreen
			LayerNetConfig = True
		End If

		' Menu items 6 and 7 act as a pair for the selection style. Whichever of the two is
		' checked is also disabled, so the user can only pick the other one.
		If SelectTypeConfig = False Then
			frmMain.mnuDisplayItem(6).Checked = True
			frmMain.mnuDisplayItem(6).Enabled = False
			frmMain.mnuDisplayItem(7).Checked = False
			SelectTypeConfig = False
		Else
			frmMain.mnuDisplayItem(6).Checked = False
			frmMain.mnuDisplayItem(7).Checked = True
			frmMain.mnuDisplayItem(7).Enabled = False
			SelectTypeConfig = True
		End If

		'=========================================================================
		'MAPバージョン設定
		'=========================================================================

		MapDataVersion = MAP_VERSION

		'=========================================================================
		'       編集モードの初期設定
		'=========================================================================

		'メインフォームのセット
		MainForm = frmMain

		MapX = 1
		MapY = 1
		' Gives MapData a 21×21 shape (indexes 0 to 20) before any call reads it. The load path or
		' SetMapSize resizes it again.
		ReDim MapData(LAYER_TOP, 20, 20, TERRAIN_NUM)

		' A quoted argument has its first and last characters removed. For example, a quoted map
		' 1.map is 11 characters long, and Mid from position 2 for 9 characters returns map 1.map.
		If Left(Command(), 1) = """" Then
			fname = Mid(Command(), 2, Len(Command()) - 2)
		Else
			fname = Command()
		End If


		'引数があれば開く
		If fname <> "" And Len(Dir(fname)) > 0 Then
			LoadMapData(fname)
		Else
			'無題なら空のマップを作成してタイトルをセット
			MapFileName = "無題"
			' SetMapSize in MODE_INITIALIZE fills the base layer with type 0, chip 0 and the top
			' layer with NO_FILE. The two Select calls therefore start the brush on type 0, chip 0
			' taken from cell 1,1.
			TC.MakeTerrainList()
			SetMapSize(20, 20, MODE_INITIALIZE)
			SetupBackground(LAYER_BASE)
			SetupBackground(LAYER_TOP)
			TC.SelectTerrainType(TDList.Name(MapData(LAYER_BASE, 1, 1, TERRAIN_TYPE)))
			TC.SelectTerrain(MapData(LAYER_BASE, 1, 1, TERRAIN_TYPE), MapData(LAYER_BASE, 1, 1, TERRAIN_NUM), MODE_INITIALIZE)
			IsTopEdited = False
			' Takes an undo snapshot without marking the map as edited. CopyAreaClear then clears
			' IsChanged and disables save and undo.
			SaveImage(False)
			CopyAreaClear()

			MainTitleChange()
		End If
		On Error GoTo 0

		frmMain.guideLab.Text = "マップチップを貼り付ける座標を左クリックしてください。"
		frmMain.Refresh()
		IsGUILocked = False

		' Tops the splash up to 2000 ms. If start-up took 600 ms, the wait is 1400 ms; if it took
		' more than 2000 ms, the result is negative and there is no sleep.
		WaitSecond = 2000 - (GetTickCount() - TitleStartTime) 'Sleepする残り時間を求める
		If WaitSecond > 0 Then
			System.Threading.Thread.Sleep(WaitSecond)
		End If
		Title.Hide()
		' Blocks here for the life of the main window.
		System.Windows.Forms.Application.Run(frmMain)
	End Sub

	'新規マップを作成
	Public Sub NewFileEdit()
		Dim OverResult As Boolean
		Dim X As Short, Y As Short

		' With Chk set to 1 the user is asked about unsaved edits first. False means Cancel or a
		' failed save, and the current map is then left as it is.
		OverResult = OverFileSave(1)
		If OverResult = False Then Exit Sub

		'各種変数をリセット
		GUIMode = ""
		frmMain.guideLab.Text = "マップチップを貼り付ける座標を左クリックしてください。"

		IsGUILocked = True
		CopyAreaClear()
		IsDragging = False
		IsTopEdited = False
		TDList.Clear()

		'タイトルをセット
		MapFileName = "無題"
		TC.MakeTerrainList()

		SetMapSize(20, 20, MODE_INITIALIZE)
		MainTitleChange()
		' Base cells get type 0, chip 0 and top cells get NO_FILE. SetupBackground draws any chip
		' number at or above NO_FILE as an empty cell.
		For X = 1 To MapWidth
			For Y = 1 To MapHeight
				MapData(LAYER_BASE, X, Y, TERRAIN_TYPE) = 0
				MapData(LAYER_BASE, X, Y, TERRAIN_NUM) = 0
				MapData(LAYER_TOP, X, Y, TERRAIN_TYPE) = NO_FILE
				MapData(LAYER_TOP, X, Y, TERRAIN_NUM) = NO_FILE
			Next Y
		Next X

		'背景を設定
		SetupBackground(LAYER_BASE)
		SetupBackground(LAYER_TOP)

		TC.SelectTerrainType(TDList.Name(MapData(LAYER_BASE, 1, 1, TERRAIN_TYPE)))
		TC.SelectTerrain(MapData(LAYER_BASE, 1, 1, TERRAIN_TYPE), MapData(LAYER_BASE, 1, 1, TERRAIN_NUM), MODE_INITIALIZE)

		' The snapshot is taken first and CopyAreaClear comes after it, so the new map starts
		' unedited with undo disabled.
		SaveImage(False)
		IsGUILocked = False
		CopyAreaClear()

		frmMain.guideLab.Text = "マップチップを貼り付ける座標を左クリックしてください。"

	End Sub

	'=========================================================================
	'       MAPファイルの読み込み
	'=========================================================================

	Public Sub OpenMapFile()
		Dim FileObj As New System.Windows.Forms.OpenFileDialog
		Dim OverResult As Boolean

		OverResult = OverFileSave(1)
		If OverResult = False Then Exit Sub

		FileObj.Title = "マップを開く"
		FileObj.InitialDirectory = MapPath
		FileObj.DefaultExt = "map"
		FileObj.Filter = "SRCマップファイル (*.map)|*.map"
		' The dialog's result is not checked. A cancelled dialog leaves FileName empty, and that
		' is what the next line tests.
		FileObj.ShowDialog()


		If FileObj.FileName = "" Then Exit Sub
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor


		GUIMode = ""
		frmMain.guideLab.Text = "マップチップを貼り付ける座標を左クリックしてください。"

		IsDragging = False
		' LoadMapData ends the whole program if the file cannot be read or if its base layer uses
		' a terrain type that isn't defined.
		LoadMapData(FileObj.FileName)
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		frmMain.guideLab.Text = "マップチップを貼り付ける座標を左クリックしてください。"
	End Sub

	'上書き保存　存在しないファイルのセーブ・名前変更を全てここで処理
	Public Function OverFileSave(Optional ByVal Chk As Short = 0) As Boolean

		Dim PopupResult As Integer
		Dim FileObj As New System.Windows.Forms.SaveFileDialog


		' True means the caller may go on: nothing changed, the user chose not to save, or the
		' save finished. False means the user cancelled or the save failed. With Chk 0 the map is
		' saved without asking.
		OverFileSave = False
		If IsChanged = False Then
			OverFileSave = True
			Exit Function
		End If

		'最後のセーブ後なんらかの地形配置をしていた場合ファイルの変更があるので
		'セーブすべきかどうかの選択肢を出す

		If Chk <> 0 Then
			' The name 無題 stands for a map that has never been saved. It is used both in the
			' prompt and as the test for whether a Save As dialog is needed.
			If MapFileName <> "無題" Then
				PopupResult = MsgBox(System.IO.Path.GetFileName(MapFileName) & "への変更を保存しますか？", MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton1, "MapEdit")
			Else
				PopupResult = MsgBox("無題" & "への変更を保存しますか？", MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton1, "MapEdit")
			End If
			' With YesNoCancel, only Cancel and No return early here. Yes falls through to the
			' save below.
			If PopupResult = MsgBoxResult.Cancel Then Exit Function

			'セーブせず終了なら保存の必要なしと考えてもう閉じてしまう
			If PopupResult = MsgBoxResult.No Then OverFileSave = True : Exit Function
		End If

		'セーブせざるをえない場合
		If MapFileName = "無題" Then
			'ファイル名が設定されていない場合新規セーブ

			FileObj.Title = "マップを保存"
			FileObj.InitialDirectory = MapPath
			FileObj.DefaultExt = "map"
			FileObj.Filter = MAPSAVE_FILTER
			' MapFileVer ("1" to "3") preselects the current format in the filter list.
			FileObj.FilterIndex = CInt(MapFileVer)
			FileObj.AddExtension = True
			FileObj.OverwritePrompt = True
			FileObj.FileName = "無題" & ".map"
			If FileObj.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then Exit Function

			' This applies when the top layer has been edited and a layerless format was chosen.
			' Yes switches to the layered format. No keeps the chosen format, so SaveMapData
			' writes only the base layer. Cancel returns False without saving.
			If IsTopEdited And FileObj.FilterIndex <> MAP_TYPE_VER3 Then
				PopupResult = MsgBox("現在のファイル形式では上部レイヤの情報が失われます。レイヤ情報付の形式にしますか？", MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton1, "MapEdit")
				Select Case PopupResult
					Case MsgBoxResult.Yes
						FileObj.FilterIndex = MAP_TYPE_VER3
					Case MsgBoxResult.No
					Case MsgBoxResult.Cancel
						Exit Function
				End Select
			End If

			' MapFileVer is updated before the save because SaveMapData refreshes the title, which
			' reads it.
			MapFileVer = CStr(FileObj.FilterIndex)
			SaveMapData(FileObj.FileName, FileObj.FilterIndex)

			'地形画像選択の情報を更新
			TC.MakeTerrainList()
		Else
			'ファイル名の設定されているファイルはそのままセーブ

			'古い形式でマップを上書きするなら確認のポップアップ
			If IsTopEdited And MapFileVer <> MAP_TYPE_VER3 Then
				' MapFileVer is a string here; Option Strict Off lets it be compared with, and
				' assigned from, the numeric constant.
				PopupResult = MsgBox("現在のファイル形式では上部レイヤの情報が失われます。レイヤ情報付の形式にしますか？", MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton1, "MapEdit")
				Select Case PopupResult
					Case MsgBoxResult.Yes
						MapFileVer = CStr(MAP_TYPE_VER3)
					Case MsgBoxResult.No
					Case MsgBoxResult.Cancel
						Exit Function
				End Select
			End If

			'問題のないパターンはファイル名を上書き
			SaveMapData(MapFileName, MapFileVer)
		End If

		' SaveMapData clears IsChanged only when the whole file was written.
		OverFileSave = Not IsChanged

	End Function

	'---------------------------------------------------------------------------
	'	マップデータファイルを名前を付けて保存
	'---------------------------------------------------------------------------

	Public Sub RenameFileSave()
		Dim OldMapPath As String
		Dim FileObj As New System.Windows.Forms.SaveFileDialog


		' Taken before the save because SaveMapData replaces MapFileName. Comparing the folders
		' afterwards shows whether the map moved to another folder.
		OldMapPath = System.IO.Path.GetDirectoryName(MapFileName)

		FileObj.Title = "マップを保存"
		FileObj.InitialDirectory = MapPath
		FileObj.DefaultExt = "map"
		FileObj.Filter = MAPSAVE_FILTER
		FileObj.FilterIndex = CInt(MapFileVer)
		FileObj.AddExtension = True
		FileObj.OverwritePrompt = True
		' The dialog starts on the current file name. For a never-saved map this is 無題, and
		' AddExtension adds .map to it.
		FileObj.FileName = System.IO.Path.GetFileName(MapFileName)
		If FileObj.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then Exit Sub

		If IsTopEdited And FileObj.FilterIndex <> MAP_TYPE_VER3 Then
			Select Case MsgBox("現在のファイル形式では上部レイヤの情報が失われます。レイヤ情報付の形式にしますか？", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton1, "MapEdit")
				Case MsgBoxResult.Yes
					FileObj.FilterIndex = MAP_TYPE_VER3
				Case MsgBoxResult.No
				Case MsgBoxResult.Cancel
					Exit Sub
			End Select
		End If


		MapFileVer = CStr(FileObj.FilterIndex)
		SaveMapData(FileObj.FileName, FileObj.FilterIndex)

		'別のフォルダに保存した場合は地形情報テーブルを作り直す

		If (OldMapPath <> System.IO.Path.GetDirectoryName(MapFileName)) Then

			TC.MakeTerrainList()

		End If

	End Sub

	'保存されていた状態に復元
	Public Sub RestoreImage()
		' Undo: copies SavedMapData back into both layers of MapData and copies the save bitmaps
		' back over the map bitmaps. SavedMapData itself is left unchanged, so calling this again
		' brings back the same state. IsChanged is not touched.
		Dim X As Short, Y As Short, Z As Short
		Dim tmpGraphics0 As System.Drawing.Graphics, tmpGraphics1 As System.Drawing.Graphics
		Dim ClearRect As System.Drawing.Rectangle

		'保存されていた状態の画像に戻す
		tmpGraphics0 = System.Drawing.Graphics.FromImage(MapBitmapField_Base)
		tmpGraphics1 = System.Drawing.Graphics.FromImage(MapBitmapField_Top)
		ClearRect = New System.Drawing.Rectangle
		' The rectangle covers the whole map. A 20×20 map gives 640×640 pixels, and because the
		' source and destination rectangles are the same, the draw is a straight copy.
		ClearRect.Width = MapWindowWidth
		ClearRect.Height = MapWindowHeight
		ClearRect.X = 0
		ClearRect.Y = 0

		GUIMode = ""
		frmMain.guideLab.Text = "マップチップを貼り付ける座標を左クリックしてください。"

		frmMain.cmdCopy.BackColor = System.Drawing.SystemColors.Control
		frmMain.cmdPaste.BackColor = System.Drawing.SystemColors.Control
		frmMain.deleteButton.BackColor = System.Drawing.SystemColors.Control

		IsDragging = False


		' Both arrays must have the same shape. SetMapSize re-dimensions them together, so each
		' resize keeps them matched.
		For Z = LAYER_BASE To LAYER_TOP
			For X = 1 To MapWidth
				For Y = 1 To MapHeight
					MapData(Z, X, Y, TERRAIN_TYPE) = SavedMapData(Z, X, Y, TERRAIN_TYPE)
					MapData(Z, X, Y, TERRAIN_NUM) = SavedMapData(Z, X, Y, TERRAIN_NUM)
				Next Y
			Next X
		Next Z

		tmpGraphics0.DrawImage(SaveBitmapField_Base, ClearRect, ClearRect, System.Drawing.GraphicsUnit.Pixel)
		tmpGraphics1.DrawImage(SaveBitmapField_Top, ClearRect, ClearRect, System.Drawing.GraphicsUnit.Pixel)

		RefreshScreen()
	End Sub

	'現在の状態を保存
	Public Sub SaveImage(Optional ByVal Change As Boolean = True)
		' Records MapData and both layer bitmaps for RestoreImage. With Change True (the default)
		' it also marks the map as edited, enables save and undo, and updates the title. Start-up,
		' a new map and loading pass False, so the snapshot alone does not flag the map.
		Dim X As Short, Y As Short, Z As Short
		Dim ClearRect As System.Drawing.Rectangle
		Dim tmpGraphics0 As System.Drawing.Graphics, tmpGraphics1 As System.Drawing.Graphics

		tmpGraphics0 = System.Drawing.Graphics.FromImage(SaveBitmapField_Base)
		tmpGraphics1 = System.Drawing.Graphics.FromImage(SaveBitmapField_Top)
		ClearRect = New System.Drawing.Rectangle
		ClearRect.Width = MapWindowWidth
		ClearRect.Height = MapWindowHeight
		ClearRect.X = 0
		ClearRect.Y = 0

		'フィールドに保持しておく
		For Z = LAYER_BASE To LAYER_TOP
			For X = 1 To MapWidth
				For Y = 1 To MapHeight
					SavedMapData(Z, X, Y, TERRAIN_TYPE) = MapData(Z, X, Y, TERRAIN_TYPE)
					SavedMapData(Z, X, Y, TERRAIN_NUM) = MapData(Z, X, Y, TERRAIN_NUM)
				Next Y
			Next X
		Next Z

		tmpGraphics0.DrawImage(MapBitmapField_Base, ClearRect, ClearRect, System.Drawing.GraphicsUnit.Pixel)
		tmpGraphics1.DrawImage(MapBitmapField_Top, ClearRect, ClearRect, System.Drawing.GraphicsUnit.Pixel)
		tmpGraphics0.Dispose() : tmpGraphics1.Dispose()

		If Change Then
			IsChanged = True
			frmMain.saveButton.Enabled = True
			frmMain._mnuFileItem_3.Enabled = True
			frmMain.cmdUndo.Enabled = True
			frmMain._mnuEditItem_0.Enabled = True
			MainTitleChange()
		End If
	End Sub

	'=========================================================================
	'指定エリアコピー
	'=========================================================================
	Public Sub AreaCopyStart()

		' GUIMode holds the name of the current mode. Every reset in this module sets it back to
		' the empty string.
		GUIMode = "領域選択"
		frmMain.guideLab.Text = "マップ編集画面かマップチップ選択画面からエリア選択範囲を指定してください。"

		' Zeroed corners mean no area has been picked yet, so an earlier selection can't be
		' reused.
		SelectedAreaX1 = 0
		SelectedAreaY1 = 0
		SelectedAreaX2 = 0
		SelectedAreaY2 = 0

		frmMain.cmdCopy.BackColor = System.Drawing.Color.LightGreen
		frmMain.cmdPaste.BackColor = System.Drawing.SystemColors.Control
		frmMain.deleteButton.BackColor = System.Drawing.SystemColors.Control

		frmMain.cmdCopy.Refresh()
	End Sub

	Public Sub AreaPasteStart()

		GUIMode = "ペースト先選択"

		frmMain.guideLab.Text = "選択したエリアを貼り付ける位置を左クリックしてください。"

		frmMain.cmdCopy.BackColor = System.Drawing.SystemColors.Control
		frmMain.cmdPaste.BackColor = System.Drawing.Color.LightGreen
		frmMain.deleteButton.BackColor = System.Drawing.SystemColors.Control

		frmMain.cmdPaste.Refresh()
	End Sub

	Public Sub LayerDeleteStart()
		' Turns the brush into an eraser. With SelectedTerrain and CurrentBitmap both NO_FILE,
		' ChangeTerrain and FillAllMap write NO_FILE, which SetupBackground draws as empty. The
		' 32-pixel preview shows the net or the white image to match LayerNetConfig.
		Dim G As System.Drawing.Graphics
		Dim tmpImage As System.Drawing.Image
		Dim ClearRect As System.Drawing.Rectangle

		G = System.Drawing.Graphics.FromImage(CurrentBitmapField)
		ClearRect = New System.Drawing.Rectangle
		ClearRect.Width = 32
		ClearRect.Height = 32
		ClearRect.X = 0
		ClearRect.Y = 0
		SelectedTerrain = NO_FILE
		CurrentBitmap = NO_FILE
		frmMain.deleteButton.BackColor = System.Drawing.Color.LightGreen
		If LayerNetConfig Then
			tmpImage = frmMain.netLab.Image
		Else
			tmpImage = frmMain.whiteLab.Image
		End If
		G.DrawImage(tmpImage, ClearRect, 0, 0, 32, 32, System.Drawing.GraphicsUnit.Pixel)
		frmMain.cmdCopy.BackColor = System.Drawing.SystemColors.Control
		frmMain.cmdPaste.BackColor = System.Drawing.SystemColors.Control
		frmMain.deleteButton.BackColor = System.Drawing.Color.LightGreen

		frmMain.cmdCopy.Refresh()
		frmMain.cmdPaste.Refresh()
		frmMain.deleteButton.Refresh()
		frmMain.picCurrent.Refresh()

		frmMain.guideLab.Text = "チップを消す座標を左クリックしてください。"
	End Sub

	Public Sub LayerChange()
		' The delete button and edit item 5 are enabled only on the top layer. On each side, the
		' menu item for the current layer is checked and disabled.
		If CurrentLayer = LAYER_BASE Then
			CurrentLayer = LAYER_TOP
			frmMain.layertopButton.BackColor = System.Drawing.Color.LightGreen
			frmMain.layertopButton.Enabled = False
			frmMain.layerbaseButton.BackColor = System.Drawing.SystemColors.Control
			frmMain.layerbaseButton.Enabled = True
			frmMain._mnuEditItem_8.Checked = True
			frmMain._mnuEditItem_8.Enabled = False
			frmMain._mnuEditItem_7.Checked = False
			frmMain._mnuEditItem_7.Enabled = True
			frmMain._mnuEditItem_5.Enabled = True
			frmMain.deleteButton.Enabled = True
		Else
			CurrentLayer = LAYER_BASE
			frmMain.layerbaseButton.BackColor = System.Drawing.Color.LightGreen
			frmMain.layerbaseButton.Enabled = False
			frmMain.layertopButton.BackColor = System.Drawing.SystemColors.Control
			frmMain.layertopButton.Enabled = True
			frmMain._mnuEditItem_7.Checked = True
			frmMain._mnuEditItem_7.Enabled = False
			frmMain._mnuEditItem_8.Checked = False
			frmMain._mnuEditItem_8.Enabled = True
			frmMain._mnuEditItem_5.Enabled = False
			frmMain.deleteButton.Enabled = False
			'消去用のチップを選択中の場合は変更する
			If (CurrentBitmap = NO_FILE And SelectedTerrain = NO_FILE) Then
				TC.SelectTerrain(MapData(CurrentLayer, 1, 1, TERRAIN_TYPE), MapData(CurrentLayer, 1, 1, TERRAIN_NUM), MODE_INITIALIZE)
			End If
		End If
		GUIMode = ""
		frmMain.guideLab.Text = "マップチップを貼り付ける座標を左クリックしてください。"
		frmMain.cmdCopy.BackColor = System.Drawing.SystemColors.Control
		frmMain.cmdPaste.BackColor = System.Drawing.SystemColors.Control
		frmMain.deleteButton.BackColor = System.Drawing.SystemColors.Control

		'画面を更新
		RefreshScreen()
	End Sub

	Public Sub ChangeMapSize()

		' IsChanged is set whatever happened in the dialog. SetupBackground called with no
		' arguments uses ID 0, so only the base layer is rebuilt here.
		frmMapSize.ShowDialog()
		GUIMode = ""
		frmMain.guideLab.Text = "マップチップを貼り付ける座標を左クリックしてください。"
		IsChanged = True
		IsDragging = False
		MainTitleChange()
		SetupBackground()
	End Sub

	'マップ全体を選択中の地形で塗りつぶす
	Public Sub FillAllMap()
		Dim X As Short, Y As Short
		Dim PopupResult As Integer

		PopupResult = MsgBox("マップ全体の塗りつぶしを行いますか？", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton1, "MELT")
		If PopupResult = MsgBoxResult.Cancel Or PopupResult = MsgBoxResult.No Then Exit Sub

		' The snapshot is taken before any cell changes, so undo returns the layer as it was
		' before the fill.
		SaveImage()

		For X = 1 To MapWidth
			For Y = 1 To MapHeight
				' Every cell of the current layer takes the brush. With the eraser selected, the
				' whole layer becomes NO_FILE.
				MapData(CurrentLayer, X, Y, TERRAIN_TYPE) = SelectedTerrain
				MapData(CurrentLayer, X, Y, TERRAIN_NUM) = CurrentBitmap
			Next Y
		Next X

		frmMain.cmdCopy.BackColor = System.Drawing.SystemColors.Control
		frmMain.cmdPaste.BackColor = System.Drawing.SystemColors.Control

		'画面を更新
		SetupBackground(CurrentLayer)

		GUIMode = ""
		frmMain.guideLab.Text = "マップチップを貼り付ける座標を左クリックしてください。"
	End Sub

	Public Sub SetMapSize(ByVal w As Short, ByVal h As Short, Optional ByVal mode As Short = 0)
		' Resizes the map to w×h cells. Outside MODE_INITIALIZE it keeps the overlapping cells,
		' fills new base cells with the chip at 1,1 and new top cells with NO_FILE. It goes
		' through SavedMapData because ReDim without Preserve clears MapData and Preserve cannot
		' change the inner dimensions. In either mode the undo copy ends up equal to the map.
		Dim X As Short, Y As Short, Z As Short
		Dim WorkHeight As Short
		Dim WorkWidth As Short

		'前のマップのサイズ---------------------------------------------------------------
		WorkWidth = MapWidth
		WorkHeight = MapHeight

		'メインフレームの変更--------------------------------------------------------------
		MapWidth = w
		MapHeight = h
		MapWindowWidth = 32 * w
		MapWindowHeight = 32 * h

		'左上の座標をセット
		MapX = 1
		MapY = 1

		'スクロールバーの最大サイズを変更
		frmMain.HScroll_Renamed.Maximum = MapWidth - 15 + 1 + frmMain.HScroll_Renamed.LargeChange - 1
		frmMain.VScroll_Renamed.Maximum = MapHeight - 15 + 1 + frmMain.VScroll_Renamed.LargeChange - 1


		'セーブ用マップデータを変更
		ReDim SavedMapData(LAYER_TOP, MapWidth, MapHeight, TERRAIN_NUM)


		'マップデータを変更
		'マップデータを作成（モード1は新規作成）

		If mode <> MODE_INITIALIZE Then
			For Z = LAYER_BASE To LAYER_TOP
				For X = 1 To MapWidth
					For Y = 1 To MapHeight
						' Growing from 20×20 to 25×25 copies the old 20×20 block. Columns and rows
						' 21 to 25 take the base chip from cell 1,1, or NO_FILE on the top layer.
						' Shrinking copies only the part that still fits.
						If X <= WorkWidth And Y <= WorkHeight Then
							SavedMapData(Z, X, Y, TERRAIN_TYPE) = MapData(Z, X, Y, TERRAIN_TYPE)
							SavedMapData(Z, X, Y, TERRAIN_NUM) = MapData(Z, X, Y, TERRAIN_NUM)
						Else
							If Z = LAYER_BASE Then
								SavedMapData(Z, X, Y, TERRAIN_TYPE) = MapData(Z, 1, 1, TERRAIN_TYPE)
								SavedMapData(Z, X, Y, TERRAIN_NUM) = MapData(Z, 1, 1, TERRAIN_NUM)
							Else
								SavedMapData(Z, X, Y, TERRAIN_TYPE) = NO_FILE
								SavedMapData(Z, X, Y, TERRAIN_NUM) = NO_FILE
							End If
						End If
					Next Y
				Next X
			Next Z

			'マップデータを変更
			ReDim MapData(LAYER_TOP, MapWidth, MapHeight, TERRAIN_NUM)

			For Z = LAYER_BASE To LAYER_TOP
				For X = 1 To MapWidth
					For Y = 1 To MapHeight
						MapData(Z, X, Y, TERRAIN_TYPE) = SavedMapData(Z, X, Y, TERRAIN_TYPE)
						MapData(Z, X, Y, TERRAIN_NUM) = SavedMapData(Z, X, Y, TERRAIN_NUM)
					Next Y
				Next X
			Next Z
		Else

			ReDim MapData(LAYER_TOP, MapWidth, MapHeight, TERRAIN_NUM)

			For X = 1 To MapWidth
				For Y = 1 To MapHeight
					SavedMapData(LAYER_BASE, X, Y, TERRAIN_TYPE) = 0
					SavedMapData(LAYER_BASE, X, Y, TERRAIN_NUM) = 0
					MapData(LAYER_BASE, X, Y, TERRAIN_TYPE) = 0
					MapData(LAYER_BASE, X, Y, TERRAIN_NUM) = 0
				Next Y
			Next X
			For X = 1 To MapWidth
				For Y = 1 To MapHeight
					SavedMapData(LAYER_TOP, X, Y, TERRAIN_TYPE) = NO_FILE
					SavedMapData(LAYER_TOP, X, Y, TERRAIN_NUM) = NO_FILE
					MapData(LAYER_TOP, X, Y, TERRAIN_TYPE) = NO_FILE
					MapData(LAYER_TOP, X, Y, TERRAIN_NUM) = NO_FILE
				Next Y
			Next X
		End If

		SetupBackground(LAYER_BASE)
		SetupBackground(LAYER_TOP)

		' Picker-layout editing is offered only when the file name contains SelectConfig and the
		' size is a multiple of 6×8. A 12×16 map, for example, gives two six-column bands of 16
		' lines, which is four pages of eight. MainTitleChange repeats this test.
		If InStr(MapFileName, "SelectConfig") >= 1 And MapWidth Mod SELECT_WINDOW_X = 0 And MapHeight Mod SELECT_WINDOW_Y = 0 Then
			ConfigEditConfig = True
			frmMain.buttun_SelectConfig.Visible = True
		Else
			ConfigEditConfig = False
			frmMain.buttun_SelectConfig.Visible = False
		End If
	End Sub

	Public Sub GridChange()
		' Each toggle flips its switch, its menu check and its button colour together, writes the
		' settings, and repaints the views that show the option.
		If GridConfig Then
			frmMain._mnuDisplayItem_1.Checked = False
			frmMain.gridButton.BackColor = System.Drawing.SystemColors.Control
			GridConfig = False
		Else
			frmMain._mnuDisplayItem_1.Checked = True
			frmMain.gridButton.BackColor = System.Drawing.Color.LightGreen
			GridConfig = True
		End If
		SaveIni()
		frmMain.gridButton.Refresh()
		frmMain.picTerrainBitmap.Refresh()
		RefreshScreen()
	End Sub

	Public Sub CoodinateChange()
		If CoodinateConfig Then
			frmMain._mnuDisplayItem_2.Checked = False
			frmMain.coodinateButton.BackColor = System.Drawing.SystemColors.Control
			CoodinateConfig = False
		Else
			frmMain._mnuDisplayItem_2.Checked = True
			frmMain.coodinateButton.BackColor = System.Drawing.Color.LightGreen
			CoodinateConfig = True
		End If
		SaveIni()
		frmMain.coodinateButton.Refresh()
		RefreshScreen()
	End Sub

	Public Sub ChipNumberChange()
		If NumberConfig Then
			frmMain._mnuDisplayItem_3.Checked = False
			frmMain.numberButton.BackColor = System.Drawing.SystemColors.Control
			NumberConfig = False
		Else
			frmMain.mnuDisplayItem(3).Checked = True
			frmMain.numberButton.BackColor = System.Drawing.Color.LightGreen
			NumberConfig = True
		End If
		SaveIni()
		frmMain.numberButton.Refresh()
		frmMain.picTerrainBitmap.Refresh()
	End Sub

	Public Sub LayerNetChange()
		Dim G As System.Drawing.Graphics
		Dim tmpImage As System.Drawing.Image
		Dim ClearRect As System.Drawing.Rectangle

		' The preview is redrawn only while the eraser is the brush. The top layer is rebuilt
		' because SetupBackground draws the net on empty cells only when LayerNetConfig is on.
		G = System.Drawing.Graphics.FromImage(CurrentBitmapField)
		ClearRect = New System.Drawing.Rectangle
		ClearRect.Width = 32
		ClearRect.Height = 32
		ClearRect.X = 0
		ClearRect.Y = 0
		If LayerNetConfig Then
			frmMain._mnuDisplayItem_4.Checked = False
			frmMain.layernetButton.BackColor = System.Drawing.SystemColors.Control
			tmpImage = frmMain.whiteLab.Image
			LayerNetConfig = False
		Else
			frmMain._mnuDisplayItem_4.Checked = True
			frmMain.layernetButton.BackColor = System.Drawing.Color.LightGreen
			tmpImage = frmMain.netLab.Image
			LayerNetConfig = True
		End If
		SaveIni()
		If CurrentBitmap = NO_FILE And SelectedTerrain = NO_FILE Then
			G.DrawImage(tmpImage, ClearRect, 0, 0, 32, 32, System.Drawing.GraphicsUnit.Pixel)
			frmMain.picCurrent.Refresh()
		End If
		frmMain.layernetButton.Refresh()
		SetupBackground(LAYER_TOP)
	End Sub

	'=========================================================================
	'       MAPファイルのロード
	'=========================================================================
	Public Sub LoadMapData(ByRef fname As String)
		' Reads the text map format. After any blank fields comes either a header (MapData, then a
		' version or Reserved, then width and height) or no header at all, in which case the file
		' is read again from the start as 20×20. Cells come in column order, X outer and Y inner,
		' as type then chip. The top-layer block, after one skipped marker field, is read only
		' from version MAP_VERSION onward. Any read error, or an undefined base terrain type,
		' shows a message and ends the program.
		Dim X As Short, Y As Short
		Dim buf As String = ""
		Dim FileNumber As Short
		Dim LayerUsed As Boolean = False

		On Error GoTo ErrorHandler

		IsGUILocked = True
		SaveImage(False)

		FileNumber = FreeFile()
		FileOpen(FileNumber, fname, OpenMode.Input, OpenAccess.Read)
		' The file name is set before anything is read, so the calls that follow already see the
		' new map's name.
		MapFileName = fname
		TC.MakeTerrainList()

		' Input takes one comma- or line-separated field at a time and drops the surrounding
		' quotes. Leading empty fields are skipped, and the quoted header compares equal to
		' MapData.
		Do
			Input(FileNumber, buf)
		Loop While buf = ""

		If buf <> "MapData" Then
			'古い形式
			SetMapSize(20, 20, MODE_INITIALIZE)
			MapDataVersion = 0
			FileClose(FileNumber)
			FileOpen(FileNumber, fname, OpenMode.Input)
			MapFileVer = CStr(MAP_TYPE_VER1)
		Else
			Input(FileNumber, buf)
			' SaveMapData writes Reserved for the oldest format. A numeric version goes through
			' CInt, so any other word sends control to the error handler.
			If buf <> "Reserved" Then
				MapDataVersion = CInt(buf)
			Else
				MapDataVersion = 0
				MapFileVer = CStr(MAP_TYPE_VER1)
			End If
			' X and Y are borrowed to hold the width and height before the cell loops reuse them.
			Input(FileNumber, X)
			Input(FileNumber, Y)
			SetMapSize(X, Y, MODE_INITIALIZE)
		End If

		'下層レイヤ
		For X = 1 To MapWidth
			For Y = 1 To MapHeight
				Input(FileNumber, MapData(LAYER_BASE, X, Y, TERRAIN_TYPE))
				Input(FileNumber, MapData(LAYER_BASE, X, Y, TERRAIN_NUM))
				' Every base cell must use a defined terrain type. On the top layer NO_FILE is
				' allowed as an empty cell.
				If Not TDList.IsDefined(MapData(LAYER_BASE, X, Y, TERRAIN_TYPE)) Then
					MsgBox("定義されていない" & VB6.Format(MapData(LAYER_BASE, X, Y, TERRAIN_TYPE)) & "番の地形データが使われています")
					FileClose(FileNumber)
					End
				End If
			Next Y
		Next X

		'上層レイヤ
		If MapDataVersion >= MAP_VERSION Then
			' Reads the marker field that SaveMapData writes before the top layer, without
			' checking it.
			Input(FileNumber, buf)
			For X = 1 To MapWidth
				For Y = 1 To MapHeight
					Input(FileNumber, MapData(LAYER_TOP, X, Y, TERRAIN_TYPE))
					Input(FileNumber, MapData(LAYER_TOP, X, Y, TERRAIN_NUM))
					If MapData(LAYER_TOP, X, Y, TERRAIN_TYPE) <> NO_FILE AndAlso Not TDList.IsDefined(MapData(LAYER_TOP, X, Y, TERRAIN_TYPE)) Then
						MsgBox("定義されていない" & VB6.Format(MapData(LAYER_TOP, X, Y, TERRAIN_TYPE)) & "番の地形データが使われています")
						FileClose(FileNumber)
						End
					End If
					' LayerUsed records whether any top cell holds a chip. It decides IsTopEdited
					' and which layer the editor opens on.
					If MapData(LAYER_TOP, X, Y, TERRAIN_NUM) <> NO_FILE Then
						LayerUsed = True
					End If
				Next Y
			Next X
			MapFileVer = CStr(MAP_TYPE_VER3)
		Else
			IsTopEdited = False
			' Version 0 (no header, or Reserved) stays MAP_TYPE_VER1. A number such as 20100 is
			' positive but below MAP_VERSION, so it becomes MAP_TYPE_VER2.
			If MapDataVersion > 0 Then MapFileVer = CStr(MAP_TYPE_VER2)
		End If

		FileClose(FileNumber)
		On Error GoTo 0

		SetupBackground(LAYER_BASE)
		SetupBackground(LAYER_TOP)
		TC.SelectTerrainType(TDList.Name(MapData(LAYER_BASE, 1, 1, TERRAIN_TYPE)))
		TC.SelectTerrain(MapData(LAYER_BASE, 1, 1, TERRAIN_TYPE), MapData(LAYER_BASE, 1, 1, TERRAIN_NUM), MODE_INITIALIZE)

		' Selects the terrain list entry whose name matches base cell 1,1. If no name matches, the
		' selection is left as it was.
		With frmMain.cboTerrainList
			For X = 0 To .Items.Count - 1
				If VB6.GetItemString(frmMain.cboTerrainList, X) = TDList.Name(MapData(LAYER_BASE, 1, 1, TERRAIN_TYPE)) Then
					.SelectedIndex = X
					Exit For
				End If
			Next X
		End With

		' Lets the repaints queued by the redraw run before the GUI is unlocked.
		System.Windows.Forms.Application.DoEvents()
		IsGUILocked = False
		' CopyAreaClear marks the loaded map as unedited and disables paste, save and undo.
		CopyAreaClear()
		MainTitleChange()

		If MapFileVer = MAP_TYPE_VER3 And LayerUsed Then
			IsTopEdited = True
			' A layered file with content on the top layer opens on the top layer; any other file
			' opens on the base layer. LayerChange is called only when the current layer is the
			' wrong one, since it toggles.
			If CurrentLayer = LAYER_BASE Then
				LayerChange()
			End If
		Else
			IsTopEdited = False
			If CurrentLayer = LAYER_TOP Then
				LayerChange()
			End If
		End If

		On Error GoTo 0
		Exit Sub

ErrorHandler:
		MsgBox(fname & "のロード中にエラーが発生しました")
		FileClose(FileNumber)
		On Error GoTo 0
		End
	End Sub

	'=========================================================================
	'       MAPファイルのセーブ
	'=========================================================================
	Public Sub SaveMapData(ByRef fname As String, Optional ByRef MapVer As Short = MAP_TYPE_VER3)
		' Writes the map to fname in the format chosen by MapVer and makes that file the current
		' map. The folder where chip images are searched for is worked out again from the new
		' location.
		Dim X As Short
		Dim LayerUsed As Boolean
		Dim Y As Short
		Dim Ver As Integer
		Dim msg As String
		Dim SW As System.IO.StreamWriter = Nothing

		LayerUsed = False
		msg = ""

		On Error GoTo ErrorHandler

		' This constructor uses the library's default UTF-8 encoding, unlike the event and layout
		' files below, which are written with code page 932.
		SW = New System.IO.StreamWriter(fname)
		' Name, folder and title change as soon as the file opens, before any cell is written, so
		' they stay changed even if a later write fails.
		MapFileName = fname
		MapPath = System.IO.Path.GetDirectoryName(fname)
		MapPath_old = MapPath
		MainTitleChange()

		'地形画像フォルダを探す
		MapBitmapPath = MapPath & "\Bitmap\Map\"
		If Dir(MapBitmapPath, FileAttribute.Directory) = "" And InStr(MapBitmapPath, "\") > 2 Then
			X = Len(MapPath)
			Do While Mid(MapPath, X, 1) Like "[!\/]"
				X = X - 1
			Loop
			MapBitmapPath = Left(MapPath, X) & "Bitmap\Map\"
		End If
		' If neither folder exists, MapBitmapPath is empty, and SetupBackground then looks only
		' under the program's own Bitmap\Map folder.
		If Len(Dir(MapBitmapPath, FileAttribute.Directory)) = 0 Then
			MapBitmapPath = ""
		End If

		' The header is written in quotes so that Input in LoadMapData reads it back as MapData.
		SW.WriteLine("""MapData""")
		Select Case MapVer
			Case MAP_TYPE_VER1
				SW.WriteLine("""Reserved""")
			Case MAP_TYPE_VER2
				' 20100 is below MAP_VERSION, so LoadMapData will not look for a top-layer block
				' in this format.
				Ver = 20100
				SW.WriteLine(Ver)
				MapDataVersion = Ver
			Case MAP_TYPE_VER3
				Ver = MAP_VERSION
				SW.WriteLine(Ver)
				MapDataVersion = Ver
		End Select
		' Width and height go on one line, and Input reads them back as two separate fields.
		SW.WriteLine(MapWidth & "," & MapHeight)

		'下層レイヤ
		For X = 1 To MapWidth
			For Y = 1 To MapHeight
				SW.WriteLine(MapData(LAYER_BASE, X, Y, TERRAIN_TYPE) & "," & MapData(LAYER_BASE, X, Y, TERRAIN_NUM))
			Next Y
		Next X

		'上層レイヤ
		If MapVer = MAP_TYPE_VER3 Then
			' The marker field that LoadMapData reads and skips before the top layer.
			SW.WriteLine("""Layer""")
			For X = 1 To MapWidth
				For Y = 1 To MapHeight
					SW.WriteLine(MapData(LAYER_TOP, X, Y, TERRAIN_TYPE) & "," & MapData(LAYER_TOP, X, Y, TERRAIN_NUM))
					If MapData(LAYER_TOP, X, Y, TERRAIN_NUM) <> NO_FILE Then
						LayerUsed = True
					End If
				Next Y
			Next X
		End If

		SW.Close()
		' Besides resetting the edited state, this forgets the copy corners and disables paste.
		CopyAreaClear()
		MainTitleChange()
		System.Windows.Forms.Application.DoEvents()

		' IsTopEdited follows what was written. Saving an edited map in a layerless format sets it
		' to False, so the next save does not ask about losing the layer again.
		If MapVer = MAP_TYPE_VER3 And LayerUsed Then
			msg = msg & "　" & vbCrLf
			msg = msg & "レイヤが有効になったマップに切り替えるには" & vbCrLf
			msg = msg & "マップを使用するイベントファイルの先頭に　" & vbCrLf
			msg = msg & "@MELTライブラリ　" & vbCrLf
			msg = msg & "と記述した上で　" & vbCrLf
			msg = msg & "MELT_ChangeMapコマンドでマップの切り替えを行って下さい　" & vbCrLf
			msg = msg & "  " & vbCrLf
			msg = msg & "また、MELT_ChangeMapを使用した場合は" & vbCrLf
			msg = msg & "使用するステージのイベントファイルに" & vbCrLf
			msg = msg & "以下のラベルを記述して下さい" & vbCrLf
			msg = msg & "#-------------------------------------------------" & vbCrLf
			msg = msg & "再開:" & vbCrLf
			msg = msg & "MELT_QuickLoadDraw" & vbCrLf
			msg = msg & "Exit" & vbCrLf
			msg = msg & "#-------------------------------------------------" & vbCrLf
			msg = msg & "(再開ラベルが既にある場合は、再開ラベルの先頭に  " & vbCrLf
			msg = msg & " MELT_QuickLoadDrawを追加しましょう)  " & vbCrLf
			MsgBox(msg)
			IsTopEdited = True
		Else
			IsTopEdited = False
		End If

		On Error GoTo 0
		Exit Sub

ErrorHandler:
		' The error path leaves IsChanged as it was, so a failed save still counts as unsaved.
		MsgBox(fname & "のセーブ中にエラーが発生しました")
		If SW IsNot Nothing Then SW.Close()
		On Error GoTo 0
	End Sub

	'=========================================================================
	'       上部レイヤ描画イベントファイルの保存
	'=========================================================================
	Public Sub SaveLayerDrawEve()
		' Appends to a scenario event file a label that reapplies every top-layer chip. For each
		' non-empty top cell it writes four lines holding the cell's coordinates, terrain name,
		' chip number and pixel position, followed by a helper label that keeps the replaced image
		' name.
		Dim X As Short, Y As Short
		Dim LabelName As String, MapName As String
		Dim PopupResult As Integer
		Dim FileObj As System.Windows.Forms.SaveFileDialog
		Dim TerrainName As String
		Dim ChipNum As Short
		Dim SW As System.IO.StreamWriter = Nothing

		' The label is built from the map's file name without its extension, so a never-saved map
		' gives 無題.
		MapName = System.IO.Path.GetFileNameWithoutExtension(MapFileName)
		LabelName = MapName & "_上部レイヤ描画実行"
		TerrainName = ""
		ChipNum = 0

		FileObj = New System.Windows.Forms.SaveFileDialog
		FileObj.Title = "上部レイヤ描画イベントファイルを保存"
		FileObj.InitialDirectory = MapPath
		FileObj.DefaultExt = "eve"
		FileObj.Filter = "SRCイベントファイル (*.eve)|*.eve"
		FileObj.FilterIndex = 0
		FileObj.AddExtension = True
		FileObj.OverwritePrompt = True
		If System.IO.Path.GetDirectoryName(MapFileName) <> "" Then
			FileObj.FileName = System.IO.Path.GetDirectoryName(MapFileName) & "\" & MapName & ".eve"
		Else
			FileObj.FileName = MapName & ".eve"
		End If
		If FileObj.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then Exit Sub

		' An existing file is only ever appended to. This question lets the user stop before
		' anything is added.
		If Dir(FileObj.FileName) <> "" Then
			PopupResult = MsgBox(System.IO.Path.GetFileName(FileObj.FileName) & "の最終行に追記しますがよろしいですね？", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "MapEdit")
			If PopupResult = MsgBoxResult.Cancel Or PopupResult = MsgBoxResult.No Then Exit Sub
		End If

		SW = New System.IO.StreamWriter(FileObj.FileName, True, System.Text.Encoding.GetEncoding(932))
		SW.WriteLine("")
		SW.WriteLine("")
		SW.WriteLine("###########################################################################################")
		SW.WriteLine("")
		SW.WriteLine("#" & MapName & "用レイヤ描画インクルードファイル")
		SW.WriteLine("")
		SW.WriteLine("#----------------------------------------------------------------------------------------")
		SW.WriteLine("")
		SW.WriteLine("再開:")
		SW.WriteLine("")
		SW.WriteLine("Call " & LabelName & " 再開")
		SW.WriteLine("")
		SW.WriteLine("Exit")
		SW.WriteLine("")
		SW.WriteLine("#----------------------------------------------------------------------------------------")
		SW.WriteLine(LabelName & ":")
		SW.WriteLine("")

		For X = 1 To MapWidth
			For Y = 1 To MapHeight
				If MapData(LAYER_TOP, X, Y, TERRAIN_NUM) <> NO_FILE Then
					' A negative chip number is written as the terrain name plus (ローカル) and the
					' positive number: -5 becomes (ローカル) with 5. The image path line still uses
					' the raw -5.
					If MapData(LAYER_TOP, X, Y, TERRAIN_NUM) >= 0 Then
						TerrainName = TDList.Name(MapData(LAYER_TOP, X, Y, TERRAIN_TYPE))
						ChipNum = MapData(LAYER_TOP, X, Y, TERRAIN_NUM)
					Else
						TerrainName = TDList.Name(MapData(LAYER_TOP, X, Y, TERRAIN_TYPE)) & "(ローカル)"
						ChipNum = MapData(LAYER_TOP, X, Y, TERRAIN_NUM) * -1
					End If
					SW.WriteLine(MapName & "_画像名保存 Args(1) " & MapName & " " & X & " " & Y & " Info(マップ," & X & "," & Y & ",ビットマップ名)")
					SW.WriteLine("ChangeTerrain " & X & " " & Y & " " & TerrainName & " " & ChipNum)
					' Pixel positions are 32*(X-1) and 32*(Y-1), so cell 3,2 is drawn at 64 32
					' with size 32 32.
					SW.WriteLine("PaintPicture _LayerBackUp[" & MapName & "," & X & "," & Y & "] " & 32 * (X - 1) & " " & 32 * (Y - 1) & " 32 32 背景")
					SW.WriteLine("PaintPicture " & TDList.Bitmap(MapData(LAYER_TOP, X, Y, TERRAIN_TYPE)) & MapData(LAYER_TOP, X, Y, TERRAIN_NUM) & ".bmp " & 32 * (X - 1) & " " & 32 * (Y - 1) & " 32 32 透過 背景")
				End If
			Next Y
		Next X

		SW.WriteLine("")
		SW.WriteLine("# 他のイベントで中途半端に描画されないようにこの時点でRedrawする")
		SW.WriteLine("Redraw")
		SW.WriteLine("")
		SW.WriteLine("Return")
		SW.WriteLine("")
		SW.WriteLine("")
		SW.WriteLine("#----------------------------------------------------------------------------------------")
		SW.WriteLine(MapName & "_画像名保存:")
		SW.WriteLine("If Args(1) = 再開 Then")
		SW.WriteLine("    Return")
		SW.WriteLine("EndIf")
		SW.WriteLine("")
		SW.WriteLine("# 地形変更前の画像を記憶しておく")
		SW.WriteLine("_LayerBackUp[Args(2),Args(3),Args(4)] = Args(5)")
		SW.WriteLine("")
		SW.WriteLine("Return")
		SW.WriteLine("")
		SW.WriteLine("###########################################################################################")
		SW.WriteLine("")
		SW.WriteLine("")
		SW.Close()

		MsgBox("シナリオでマップ表示後に「" & LabelName & "」をCallしてください")
		On Error GoTo 0
	End Sub

	'=========================================================================
	'       地形選択ウィンドウの並び（SelectConfig.txt）の保存
	'=========================================================================
	Public Sub SaveSelectConfig()
		Dim X As Short, Y As Short, Band As Short
		Dim ConfigPath As String
		Dim FileObj As New System.Windows.Forms.SaveFileDialog
		Dim SW As System.IO.StreamWriter

		' The layout goes to the chip folder that MakeTerrainList reads it from: the program's
		' Bitmap\Map\<bitmap>\, or the one under MapBitmapPath for a "(ローカル)" entry.
		If Right(VB6.GetItemString(frmMain.cboTerrainList, CurrentTerrain), 6) = "(ローカル)" Then
			' CurrentTerrain is an index into cboTerrainList. It goes through TC.GetOrderID before
			' TDList.Bitmap gives the folder name.
			ConfigPath = MapBitmapPath & "\" & TDList.Bitmap(TC.GetOrderID(CurrentTerrain)) & "\"
		Else
			ConfigPath = My.Application.Info.DirectoryPath & "\Bitmap\Map\" & TDList.Bitmap(TC.GetOrderID(CurrentTerrain)) & "\"
		End If
		' CreateDirectory does nothing when the folder already exists.
		System.IO.Directory.CreateDirectory(ConfigPath)

		FileObj.Title = "地形選択ウィンドウの並びを保存"
		FileObj.InitialDirectory = ConfigPath
		FileObj.Filter = "SelectConfig.txt|SelectConfig.txt"
		FileObj.FileName = "SelectConfig.txt"
		FileObj.OverwritePrompt = True
		If FileObj.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then Exit Sub

		' One line of six chip numbers for each map row: the six-column bands from left to right,
		' each from top to bottom, so that every eight lines make one page. An empty top cell
		' writes NO_FILE, the reader's empty slot.
		SW = New System.IO.StreamWriter(FileObj.FileName, False, System.Text.Encoding.GetEncoding(932))
		' Integer division decides the band count. A 12-wide map gives bands 0 and 1, and band 1
		' covers columns 7 to 12. A 14-wide map gives the same two bands, so columns 13 and 14 are
		' not written.
		For Band = 0 To MapWidth \ SELECT_WINDOW_X - 1
			For Y = 1 To MapHeight
				For X = 1 To SELECT_WINDOW_X
					SW.Write(MapData(CurrentLayer, Band * SELECT_WINDOW_X + X, Y, TERRAIN_NUM) & IIf(X < SELECT_WINDOW_X, ",", vbCrLf))
				Next X
			Next Y
		Next Band
		SW.Close()

		TC.MakeTerrainList()
	End Sub

	'=========================================================================
	'       マップ画像の作成
	'=========================================================================
	Public Sub SetupBackground(Optional ByVal ID As Short = 0, Optional ByVal x1 As Short = 0, Optional ByVal y1 As Short = 0, Optional ByVal x2 As Short = 0, Optional ByVal y2 As Short = 0)
		' Rebuilds one layer's bitmap (ID 0 is the base layer, anything else the top layer) for
		' the cells x1,y1 to x2,y2, or the whole map when x1 is 0. Each chip image is looked up
		' under three file names, first in MapBitmapPath and then in the program's Bitmap\Map
		' folder. A chip with no image is drawn as the net or white tile. Images are cached only
		' for the length of one call, keyed by type and chip.
		Dim ImageCache As ArrayList
		Dim FileName1 As String, FileName2 As String, FileName3 As String
		Dim IsLoaded As Boolean
		Dim i As Short
		Dim G As System.Drawing.Graphics
		Dim DrawRect As System.Drawing.Rectangle
		Dim LineCount As Short, BarWidth As Short
		Dim CacheCount As Short = 0
		Dim NumCache As ArrayList
		Dim TypeCache As New ArrayList
		Dim X As Short, Y As Short

		NumCache = New ArrayList
		ImageCache = New ArrayList
		BarWidth = 208
		LineCount = 0
		' Progress bar state: the bar grows to 208 pixels over the rows. After 5 of 20 rows, Size
		' is 5/20*208 = 52.
		Loading.X = 140
		Loading.Size = 1
		G = Nothing

		DrawRect = New System.Drawing.Rectangle
		DrawRect.X = 0
		DrawRect.Y = 0
		DrawRect.Width = 32
		DrawRect.Height = 32

		If ID = LAYER_BASE Then
			G = System.Drawing.Graphics.FromImage(MapBitmapField_Base)
		Else
			G = System.Drawing.Graphics.FromImage(MapBitmapField_Top)
		End If

		' Only a call starting at column 0 clears the bitmap. A partial redraw clears its own
		' rectangle, so that a cell left empty loses its old chip, and keeps the pixels outside it.
		If x1 = 0 Then
			G.Clear(System.Drawing.Color.White)
		Else
			G.FillRectangle(System.Drawing.Brushes.White, 32 * (x1 - 1), 32 * (y1 - 1), 32 * (x2 - x1 + 1), 32 * (y2 - y1 + 1))
		End If
		If x1 <= 0 Then
			x1 = 1
		End If
		If y1 <= 0 Then
			y1 = 1
		End If
		' A zero or too-large far corner means up to the map's edge. A paste from column 18 to 22
		' on a 20-wide map draws columns 18 to 20.
		If x2 = 0 Or x2 > MapWidth Then
			x2 = MapWidth
		End If
		If y2 = 0 Or y2 > MapHeight Then
			y2 = MapHeight
		End If

		If CurrentLayer = LAYER_BASE Then
			frmMain.guideLab.Text = "下層レイヤ情報ローディング中"
		Else
			frmMain.guideLab.Text = "上層レイヤ情報ローディング中"
		End If
		Loading.Visible = True

		For Y = y1 To y2
			LineCount = LineCount + 1
			Loading.Size = CShort(LineCount / (y2 - y1 + 1) * BarWidth)
			frmMain.guideLab.Refresh()
			For X = x1 To x2
				' Chip numbers below NO_FILE are drawn from images. NO_FILE and anything above it
				' count as empty cells.
				If MapData(ID, X, Y, TERRAIN_NUM) < NO_FILE Then
					'読み込み済みの画像を探す
					For i = 0 To CacheCount - 1
						If TypeCache(i) = MapData(ID, X, Y, TERRAIN_TYPE) And NumCache(i) = MapData(ID, X, Y, TERRAIN_NUM) Then
							Exit For
						End If
					Next i
					If i >= CacheCount Then
						' Three name patterns are tried in this order. For a bitmap name b and
						' chip 7 they are b\b0007.bmp, b0007.bmp and b7.bmp.
						FileName1 = TDList.Bitmap(MapData(ID, X, Y, TERRAIN_TYPE)) & "\" & TDList.Bitmap(MapData(ID, X, Y, TERRAIN_TYPE)) & VB6.Format(MapData(ID, X, Y, TERRAIN_NUM), "0000") & ".bmp"
						FileName2 = TDList.Bitmap(MapData(ID, X, Y, TERRAIN_TYPE)) & VB6.Format(MapData(ID, X, Y, TERRAIN_NUM), "0000") & ".bmp"
						FileName3 = TDList.Bitmap(MapData(ID, X, Y, TERRAIN_TYPE)) & VB6.Format(MapData(ID, X, Y, TERRAIN_NUM)) & ".bmp"
						IsLoaded = False
						If MapBitmapPath <> "" Then
							If Len(Dir(MapBitmapPath & FileName1)) > 0 Then
								' Backslashes are turned into forward slashes before
								' Image.FromFile is given the path.
								TmpBitmapField = System.Drawing.Image.FromFile(Replace(MapBitmapPath & FileName1, "\", "/"))
								IsLoaded = True
							ElseIf Len(Dir(MapBitmapPath & FileName2)) > 0 Then
								TmpBitmapField = System.Drawing.Image.FromFile(Replace(MapBitmapPath & FileName2, "\", "/"))
								IsLoaded = True
							ElseIf Len(Dir(MapBitmapPath & FileName3)) > 0 Then
								TmpBitmapField = System.Drawing.Image.FromFile(Replace(MapBitmapPath & FileName3, "\", "/"))
								IsLoaded = True
							End If
						End If
						If Not IsLoaded Then
							If Len(Dir(My.Application.Info.DirectoryPath & "\Bitmap\Map\" & FileName1)) > 0 Then
								TmpBitmapField = System.Drawing.Image.FromFile(Replace(My.Application.Info.DirectoryPath & "\Bitmap\Map\" & FileName1, "\", "/"))
							ElseIf Len(Dir(My.Application.Info.DirectoryPath & "\Bitmap\Map\" & FileName2)) > 0 Then
								TmpBitmapField = System.Drawing.Image.FromFile(Replace(My.Application.Info.DirectoryPath & "\Bitmap\Map\" & FileName2, "\", "/"))
							ElseIf Len(Dir(My.Application.Info.DirectoryPath & "\Bitmap\Map\" & FileName3)) > 0 Then
								TmpBitmapField = System.Drawing.Image.FromFile(Replace(My.Application.Info.DirectoryPath & "\Bitmap\Map\" & FileName3, "\", "/"))
							ElseIf frmMain._mnuDisplayItem_4.Checked Then
								TmpBitmapField = frmMain.netLab.Image
							Else
								TmpBitmapField = frmMain.whiteLab.Image
							End If
						End If
						DrawRect.X = 32 * (X - 1)
						DrawRect.Y = 32 * (Y - 1)
						G.DrawImage(TmpBitmapField, DrawRect, 0, 0, 32, 32, System.Drawing.GraphicsUnit.Pixel)
						TypeCache.Add(MapData(ID, X, Y, TERRAIN_TYPE))
						NumCache.Add(MapData(ID, X, Y, TERRAIN_NUM))
						' The cache keeps a clone, so the image loaded from the file can be
						' disposed while later cells reuse the copy.
						ImageCache.Add(TmpBitmapField.Clone())
						CacheCount = CacheCount + 1
						' An image loaded from a file is released once cloned; the blank chips stay.
						If TmpBitmapField IsNot frmMain.netLab.Image And TmpBitmapField IsNot frmMain.whiteLab.Image Then TmpBitmapField.Dispose()
					Else
						DrawRect.X = 32 * (X - 1)
						DrawRect.Y = 32 * (Y - 1)
						G.DrawImage(ImageCache(i), DrawRect, 0, 0, 32, 32, System.Drawing.GraphicsUnit.Pixel)
					End If
				ElseIf LayerNetConfig Then
					TmpBitmapField = frmMain.netLab.Image
					G.DrawImage(TmpBitmapField, 32 * (X - 1), 32 * (Y - 1))
				End If
			Next X
		Next Y

		Loading.Visible = False
		frmMain.guideLab.Refresh()

		If x2 = 0 And y2 = 0 Then
			MapX = 1
			MapY = 1
		End If

		' The cached clones are disposed at the end, so nothing from this cache carries over to
		' the next call.
		For i = 0 To CacheCount - 1
			ImageCache(i).Dispose()
		Next i
		ImageCache.Clear()
		G.Dispose()
		RefreshScreen()
	End Sub

	Public Sub ErrorMessage(ByVal msg As String)
		MsgBox(msg, MsgBoxStyle.Exclamation, "MapEdit")
	End Sub

	'画面を更新
	Public Sub RefreshScreen()
		' Moves the scrollbars to MapX and MapY when they differ, then repaints the main view and
		' the overview map.
		If frmMain.HScroll_Renamed.Value <> MapX Then
			frmMain.HScroll_Renamed.Value = MapX
		ElseIf frmMain.VScroll_Renamed.Value <> MapY Then
			frmMain.VScroll_Renamed.Value = MapY
		End If
		frmMain.picMain.Refresh()
		frmMain.picGlobalMap.Refresh()
	End Sub

	'マップ上の選択エリアをコピー
	Public Sub CopySelectedArea()
		' Copies the selected cells of the current layer, both as pixels into SelectedBitmapField
		' and as type/chip pairs into SelectedAreaData. A drag from 5,3 to 2,4 is swapped to X 2–5
		' and Y 3–4. That gives a 128×64 pixel block read from pixel 32,64, with W 3 and H 1, so
		' the array is 0..3 by 0..1.
		Dim AreaHeight As Short
		Dim X As Short, Y As Short
		Dim SrcBitmap As System.Drawing.Bitmap
		Dim DestRect As System.Drawing.Rectangle
		Dim G As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(SelectedBitmapField)
		Dim tmp As Short
		Dim AreaWidth As Short

		DestRect = New System.Drawing.Rectangle
		If CurrentLayer = LAYER_BASE Then
			SrcBitmap = MapBitmapField_Base
		Else
			SrcBitmap = MapBitmapField_Top
		End If

		If SelectedAreaX2 < SelectedAreaX1 Then
			tmp = SelectedAreaX1
			SelectedAreaX1 = SelectedAreaX2
			SelectedAreaX2 = tmp
		End If
		If SelectedAreaY2 < SelectedAreaY1 Then
			tmp = SelectedAreaY1
			SelectedAreaY1 = SelectedAreaY2
			SelectedAreaY2 = tmp
		End If

		AreaWidth = 32 * (SelectedAreaX2 - SelectedAreaX1 + 1)
		AreaHeight = 32 * (SelectedAreaY2 - SelectedAreaY1 + 1)
		DestRect.X = 0
		DestRect.Y = 0
		DestRect.Width = AreaWidth
		DestRect.Height = AreaHeight
		G.Clear(System.Drawing.Color.White)
		G.DrawImage(SrcBitmap, DestRect, 32 * (SelectedAreaX1 - 1), 32 * (SelectedAreaY1 - 1), AreaWidth, AreaHeight, System.Drawing.GraphicsUnit.Pixel)

		SelectedAreaW = SelectedAreaX2 - SelectedAreaX1
		SelectedAreaH = SelectedAreaY2 - SelectedAreaY1
		ReDim SelectedAreaData(SelectedAreaW, SelectedAreaH, TERRAIN_NUM)
		For X = SelectedAreaX1 To SelectedAreaX2
			For Y = SelectedAreaY1 To SelectedAreaY2
				SelectedAreaData(X - SelectedAreaX1, Y - SelectedAreaY1, TERRAIN_TYPE) = MapData(CurrentLayer, X, Y, TERRAIN_TYPE)
				SelectedAreaData(X - SelectedAreaX1, Y - SelectedAreaY1, TERRAIN_NUM) = MapData(CurrentLayer, X, Y, TERRAIN_NUM)
			Next Y
		Next X

		frmMain.cmdPaste.Enabled = True
		frmMain._mnuEditItem_2.Enabled = True
		frmMain.guideLab.Text = "選択エリアを貼り付ける場所を指定してください。"
	End Sub

	'地形選択ウィンドウ上の選択エリアをコピー
	Public Sub CopySelectedChipArea()
		' Same as CopySelectedArea, but the corners are picker cells. TC.GetTerrainChipNumber
		' takes them 0-based. An empty slot becomes NO_CHANGE so that a paste leaves that map cell
		' as it is. Every other slot gets the type from TC.GetOrderID(CurrentTerrain).
		Dim AreaHeight As Short
		Dim X As Short, Y As Short
		Dim SrcBitmap As System.Drawing.Bitmap
		Dim ChipNum As Short
		Dim DestRect As System.Drawing.Rectangle
		Dim G As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(SelectedBitmapField)
		Dim tmp As Short
		Dim AreaWidth As Short

		SrcBitmap = TerrainBitmapField
		DestRect = New System.Drawing.Rectangle

		If SelectedAreaX2 < SelectedAreaX1 Then
			tmp = SelectedAreaX1
			SelectedAreaX1 = SelectedAreaX2
			SelectedAreaX2 = tmp
		End If
		If SelectedAreaY2 < SelectedAreaY1 Then
			tmp = SelectedAreaY1
			SelectedAreaY1 = SelectedAreaY2
			SelectedAreaY2 = tmp
		End If

		AreaWidth = 32 * (SelectedAreaX2 - SelectedAreaX1 + 1)
		AreaHeight = 32 * (SelectedAreaY2 - SelectedAreaY1 + 1)
		DestRect.X = 0
		DestRect.Y = 0
		DestRect.Width = AreaWidth
		DestRect.Height = AreaHeight
		G.Clear(System.Drawing.Color.White)
		G.DrawImage(SrcBitmap, DestRect, 32 * (SelectedAreaX1 - 1), 32 * (SelectedAreaY1 - 1), AreaWidth, AreaHeight, System.Drawing.GraphicsUnit.Pixel)

		SelectedAreaW = SelectedAreaX2 - SelectedAreaX1
		SelectedAreaH = SelectedAreaY2 - SelectedAreaY1
		ReDim SelectedAreaData(SelectedAreaW, SelectedAreaH, TERRAIN_NUM)
		For X = SelectedAreaX1 To SelectedAreaX2
			For Y = SelectedAreaY1 To SelectedAreaY2
				ChipNum = TC.GetTerrainChipNumber(X - 1, Y - 1)
				If ChipNum = NO_FILE Then
					SelectedAreaData(X - SelectedAreaX1, Y - SelectedAreaY1, TERRAIN_TYPE) = NO_CHANGE
					SelectedAreaData(X - SelectedAreaX1, Y - SelectedAreaY1, TERRAIN_NUM) = NO_CHANGE
				Else
					SelectedAreaData(X - SelectedAreaX1, Y - SelectedAreaY1, TERRAIN_TYPE) = TC.GetOrderID(CurrentTerrain)
					SelectedAreaData(X - SelectedAreaX1, Y - SelectedAreaY1, TERRAIN_NUM) = ChipNum
				End If
			Next Y
		Next X

		frmMain.cmdPaste.Enabled = True
		frmMain._mnuEditItem_2.Enabled = True
	End Sub

	'選択エリアを貼り付け
	Public Sub PasteSelectedArea()
		' The corners must already hold the target rectangle with the same size as the copied one.
		' Cells that fall outside the map, and cells holding NO_CHANGE, are left unchanged.
		Dim X As Short, Y As Short

		SaveImage()

		For X = SelectedAreaX1 To SelectedAreaX2
			For Y = SelectedAreaY1 To SelectedAreaY2
				If 1 <= X And X <= MapWidth And 1 <= Y And Y <= MapHeight AndAlso SelectedAreaData(X - SelectedAreaX1, Y - SelectedAreaY1, TERRAIN_TYPE) <> NO_CHANGE Then
					MapData(CurrentLayer, X, Y, TERRAIN_TYPE) = SelectedAreaData(X - SelectedAreaX1, Y - SelectedAreaY1, TERRAIN_TYPE)
					MapData(CurrentLayer, X, Y, TERRAIN_NUM) = SelectedAreaData(X - SelectedAreaX1, Y - SelectedAreaY1, TERRAIN_NUM)
				End If
			Next Y
		Next X

		' A partial redraw of just the pasted rectangle. SetupBackground clamps it to the map's
		' edge.
		SetupBackground(CurrentLayer, SelectedAreaX1, SelectedAreaY1, SelectedAreaX2, SelectedAreaY2)

		If CurrentLayer = LAYER_TOP Then
			IsTopEdited = True
		End If

		frmMain.guideLab.Text = "マップチップを貼り付ける座標を左クリックしてください。"
	End Sub

	'指定された座標の地形を変更
	Public Sub ChangeTerrain(ByVal X As Short, ByVal Y As Short)
		' Paints the brush into one 1-based cell, taking an undo snapshot first. The cell is drawn
		' from the preview image CurrentBitmapField rather than reloaded from disk. Cell 3,2 lands
		' at pixel 64,32.
		Dim G As System.Drawing.Graphics
		Dim DrawRect As System.Drawing.Rectangle

		DrawRect = New System.Drawing.Rectangle
		DrawRect.X = 32 * (X - 1)
		DrawRect.Y = 32 * (Y - 1)
		DrawRect.Width = 32
		DrawRect.Height = 32

		If CurrentLayer = LAYER_BASE Then
			G = System.Drawing.Graphics.FromImage(MapBitmapField_Base)
		Else
			G = System.Drawing.Graphics.FromImage(MapBitmapField_Top)
			' Any paint on the top layer, erasing included, counts as a top-layer edit, which the
			' save routines check before using a layerless format.
			IsTopEdited = True
		End If

		SaveImage()

		MapData(CurrentLayer, X, Y, TERRAIN_TYPE) = SelectedTerrain
		MapData(CurrentLayer, X, Y, TERRAIN_NUM) = CurrentBitmap

		G.DrawImage(CurrentBitmapField, DrawRect, 0, 0, 32, 32, System.Drawing.GraphicsUnit.Pixel)
		G.Dispose()

		frmMain.picMain.Refresh()
		frmMain.picGlobalMap.Refresh()
		frmMain.picTerrainBitmap.Refresh()
		frmMain.guideLab.Text = "マップチップを貼り付ける座標を左クリックしてください。"
	End Sub

	'データエラーの表示
	Public Sub DataErrorMessage(ByRef msg As String, ByRef fname As String, ByVal line_num As Short, ByRef line_buf As String, ByRef dname As String)
		Dim err_msg As String

		err_msg = fname & "：" & line_num & "行目" & vbCrLf

		If Len(dname) > 0 Then
			err_msg = err_msg & dname & "のデータが不正です。" & vbCrLf
		End If

		If Len(msg) > 0 Then
			err_msg = err_msg & msg & vbCrLf
		End If

		If dname = "" And msg = "" Then
			err_msg = err_msg & "データが不正です。" & vbCrLf
		End If

		err_msg = err_msg & line_buf

		MsgBox(err_msg)
	End Sub

	''' <summary>
	''' Returns False for every option name.
	''' </summary>
	Public Function IsOptionDefined(ByRef oname As String) As Boolean
		IsOptionDefined = False
	End Function

	'タイトルを更新
	Public Sub MainTitleChange()
		' The format text is TITLE_VER_STR(CInt(MapFileVer)), so "3" shows the layered-format
		' label.
		If IsChanged Then
			frmMain.Text = "ＭapＥditorＬayerＴype " & System.IO.Path.GetFileName(MapFileName) & " (" & MapWidth & "×" & MapHeight & ") " & TITLE_VER_STR(CInt(MapFileVer)) & "  【編集済み】"
		Else
			frmMain.Text = "ＭapＥditorＬayerＴype " & System.IO.Path.GetFileName(MapFileName) & " (" & MapWidth & "×" & MapHeight & ") " & TITLE_VER_STR(CInt(MapFileVer))
		End If

		If InStr(MapFileName, "SelectConfig") >= 1 And MapWidth Mod SELECT_WINDOW_X = 0 And MapHeight Mod SELECT_WINDOW_Y = 0 Then
			ConfigEditConfig = True
			frmMain.buttun_SelectConfig.Visible = True
		Else
			ConfigEditConfig = False
			frmMain.buttun_SelectConfig.Visible = False
		End If
	End Sub

	'コピー領域と編集状態をクリア
	Public Sub CopyAreaClear()
		' Besides forgetting the copy corners, this is the only place in this module that sets
		' IsChanged to False, which is why load, save and new map all call it.
		IsChanged = False
		SelectedAreaX1 = 0
		SelectedAreaY1 = 0
		SelectedAreaX2 = 0
		SelectedAreaY2 = 0
		frmMain.cmdPaste.Enabled = False
		frmMain._mnuEditItem_2.Enabled = False
		frmMain.saveButton.Enabled = False
		frmMain._mnuFileItem_3.Enabled = False
		frmMain.cmdUndo.Enabled = False
		frmMain._mnuEditItem_0.Enabled = False
	End Sub

	Public Structure FILETIME
		Dim dwLowDateTime As Integer
		Dim dwHighDateTime As Integer
	End Structure

	'コモンダイアログリターン設定
	Public Structure FileDialogResult
		Dim Name As String
		Dim Index As Short
	End Structure

	''' <summary>
	''' Progress bar state written by SetupBackground. X is the bar's left position and Size is its
	''' current width in pixels, up to 208.
	''' </summary>
	Public Structure LoadingTable
		Dim Visible As Boolean
		Dim X As Short
		Dim Size As Short
	End Structure

	'MapEditのためのデータ構造体
	Public Structure MapChipInfo
		Dim ID As Short 'これのイメージタイプのID
		Dim Num As Short 'ビットマップナンバー
	End Structure

	''' <summary>
	''' Two 32-bit fields, the layout that GetCursorPos and ScreenToClient expect.
	''' </summary>
	Public Structure POINTAPI
		Dim X As Integer
		Dim Y As Integer
	End Structure

	Public Structure WIN32_FIND_DATA
		Dim dwFileAttributes As Integer
		Dim ftCreationTime As FILETIME
		Dim ftLastAccessTime As FILETIME
		Dim ftLastWriteTime As FILETIME
		Dim nFileSizeHigh As Integer
		Dim nFileSizeLow As Integer
		Dim dwReserved0 As Integer
		Dim dwReserved1 As Integer
		''' <summary>
		''' The name buffer is marshalled as MAX_PATH + 1 = 257 characters, and the short name as
		''' 15.
		''' </summary>
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=MAX_PATH + 1), VBFixedString(MAX_PATH)> Dim cFileName() As Char
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=15), VBFixedString(14)> Dim cAlternate() As Char
	End Structure
End Module
