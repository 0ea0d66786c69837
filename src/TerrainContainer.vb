' Builds and serves the terrain chip palette of the map editor. MakeTerrainList loads terrain
' definitions into TDList and scans the application's and the map's bitmap folders twice:
' SearchMapChip_pre only counts matching chip files to size the work arrays, and SearchMapChip
' then records their numbers. It then sorts each entry's chip numbers, lays them out into
' selection pages and fills frmMain.cboTerrainList. Chip images are loaded lazily:
' SelectTerrainType and SelectTerrain call RegisterBitmap the first time an entry is shown, which
' appends one image per chip to TB_Table and records where that run starts in RegistAList. Every
' other member reads the tables MakeTerrainList builds, so it must run first, and running it again
' clears them all.
Option Strict Off
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Every per-entry collection here (both TC_List lists, TerrainNumAList, TerrainListID, RegistAList
''' and the combo box items) is indexed by the same entry number TID. TID is assigned in
''' the order entries are added in MakeTerrainList. One terrain yields up to two entries: one for
''' chip numbers 0 and above, and one "(ローカル)" entry for negative numbers.
''' </summary>
Friend Class TerrainContainer
    ''' <summary>
    ''' Number(page, x, y) holds chip numbers for a 6 by 8 grid of 48 cells per page, and empty
    ''' cells hold NO_FILE. Max is the last page index, not the page count.
    ''' </summary>
    Structure TerrainSelectList
        Dim Number(,,) As Short
        Dim Max As Short
    End Structure

    ''' <summary>
    ''' SELECT_FILENUM and SELECT_CONFIG are the two indexes of TC_List, chosen by the callers that
    ''' read a page.
    ''' </summary>
    Public Const SELECT_PAGE_MAX As Short = 200
    Public Const SELECT_FILENUM As Short = 0
    Public Const SELECT_CONFIG As Short = 1
    Public Const SELECT_APP As Short = 0
    Public Const SELECT_LOCAL As Short = 1

    ''' <summary>
    ''' Index 0 collects chip numbers of 0 and above and index 1 the negative ones, for the one
    ''' terrain being scanned; MakeTerrainList refills both for each terrain, and BmpFileCnt keeps
    ''' the matching counts.
    ''' </summary>
    Private BmpFileList(1) As ArrayList
    Private BmpFileCnt(1) As Short
    ''' <summary>
    ''' TC_List(SELECT_FILENUM) holds pages laid out from the found chip numbers.
    ''' TC_List(SELECT_CONFIG) holds pages from SelectConfig.txt, or the same layout when no such
    ''' file exists.
    ''' </summary>
    Private TC_List(1) As ArrayList
    ''' <summary>
    ''' Chip images of all registered entries, appended in registration order; an entry's images
    ''' form one contiguous run whose k-th image belongs to the k-th number of its sorted chip list.
    ''' </summary>
    Private TB_Table As New ArrayList
    ''' <summary>
    ''' A value of -1 means the entry's images are not loaded yet; MakeTerrainList sizes this to one
    ''' slot more than the entry count and sets every slot to -1.
    ''' </summary>
    Private RegistAList() As Short  'ビットマップ登録リストの開始ID
    ''' <summary>
    ''' Per entry, the sorted list of its chip numbers; a number's position in this list is its
    ''' offset within the entry's TB_Table run.
    ''' </summary>
    Public TerrainNumAList As New ArrayList
    ''' <summary>
    ''' Maps a combo box label (the terrain name, or the name plus "(ローカル)") to its entry number;
    ''' Hashtable.Add throws if a second entry produces the same label.
    ''' </summary>
    Private TerrainNameList As New Hashtable
    ''' <summary>
    ''' Per entry, the position in TDList's ordering it came from, turned back into a terrain ID
    ''' with TDList.OrderedID.
    ''' </summary>
    Private TerrainListID As New ArrayList
    ''' <summary>
    ''' Next free index in TB_Table; RegisterBitmap raises it once for each image it adds, so it
    ''' stays equal to TB_Table.Count.
    ''' </summary>
    Private BitmapIDCounter As Short = 0
    ''' <summary>
    ''' Number of entries found by the counting pass; it sizes loadTD before the second pass fills
    ''' it.
    ''' </summary>
    Private MaxTerrain As Short = 0

    ''' <summary>
    ''' Returns the offset of chip number Num in entry ID's sorted list, or -1 from
    ''' ArrayList.IndexOf when the entry has no such chip.
    ''' </summary>
    Public Function GetTerrainNum(ByVal ID As Short, ByVal Num As Short) As Integer
        Dim tlist As ArrayList
        tlist = TerrainNumAList.Item(ID)
        GetTerrainNum = tlist.IndexOf(Num)
    End Function

    ''' <summary>
    ''' Adds the chip's offset to the start of the entry's run, so RegisterBitmap must already have
    ''' run for ID. Example: a run starting at 40 with chips {0, 1, 5} maps Num 5 to offset 2 and
    ''' TB_Table item 42.
    ''' </summary>
    Public Function GetTerrainBitmap(ByVal ID As Short, ByVal Num As Short) As Image
        GetTerrainBitmap = TB_Table.Item(RegistAList(ID) + GetTerrainNum(ID, Num))
    End Function

    ''' <summary>
    ''' Reads the cell at column x, row y of the current page of the current entry, taking the
    ''' config layout when menu item _mnuDisplayItem_7 is checked.
    ''' </summary>
    Public Function GetTerrainChipNumber(ByVal x As Short, ByVal y As Short) As Short
        Dim config_no As Short = 0
        If frmMain._mnuDisplayItem_7.Checked = True Then config_no = SELECT_CONFIG
        Dim tmp_list As TerrainContainer.TerrainSelectList = TC_List(config_no).Item(CurrentTerrain)
        GetTerrainChipNumber = tmp_list.Number(CurrentPage, x, y)
    End Function

    ''' <summary>
    ''' Converts an entry number into the TDList terrain ID it was built from.
    ''' </summary>
    Public Function GetOrderID(ByVal ID As Short) As Short
        GetOrderID = TDList.OrderedID(TerrainListID.Item(ID))
    End Function

    ''' <summary>
    ''' ID is a TDList terrain ID rather than an entry number; the sign of sub_id picks the plain
    ''' entry or its "(ローカル)" twin, matching how MakeTerrainList split chip numbers by sign.
    ''' </summary>
    Public Function GetChipNumList(ByVal ID As Short, ByVal sub_id As Short) As ArrayList
        Dim terrain_name As String
        Dim name As String
        terrain_name = TDList.Name(ID)
        If sub_id >= 0 Then
            name = terrain_name
        Else
            name = terrain_name & "(ローカル)"
        End If
        GetChipNumList = TerrainNumAList(TerrainNameList.Item(name))
    End Function

    ''' <summary>
    ''' Rebuilds every table in two passes over TDList. The first pass only counts how many entries
    ''' will exist. The second pass gathers, deduplicates and sorts each entry's chip numbers,
    ''' builds its file-number pages and config pages, and adds its combo box item. All of this
    ''' keeps one shared entry number, TID.
    ''' </summary>
    Public Sub MakeTerrainList()
        Dim Fname As String
        Dim SecID, TID As Short
        Dim ChipFileList As New ArrayList
        Dim SubChipFileList As New ArrayList
        Dim SelectFile As String = "", SelectConfig As String = ""
        Const LOAD_LINE_MAX As Short = 4
        Dim buf As String, loop_element As Short
        Dim tmpString As String
        Dim tmp_select_list As TerrainContainer.TerrainSelectList
        Dim TerrainID As Short
        Dim SelectNum As Short

        SecID = 0
        TID = 0
        MaxTerrain = 0
        Dim j As Short
        Const BAR_LEN As Short = 240
        Dim bar_prog As Short = 0
        Const BAR_X As Short = 108
        Dim i As Short
        Dim max_block As Short, page_max As Short, x, y As Short
        Dim files As Short
        With Loading
            ' The loading bar starts one pixel wide at x 108 and grows during the second pass.
            .X = BAR_X : .Size = 1
        End With
        ' RefreshBlock stays True for the whole rebuild and is set back to False at the end.
        RefreshBlock = True
        TC_List(SELECT_FILENUM) = New ArrayList
        TC_List(SELECT_CONFIG) = New ArrayList
        frmMain.guideLab.Text = "地形データローディング中"
        Loading.Visible = True

        CurrentTerrain = 0 : CurrentBitmap = 0 : SelectedTerrain = 0
        'マップファイル名未定時は過去のパスを参照
        If MapFileName = "無題" And Len(MapPath_old) > 1 Then
            MapPath = MapPath_old
        Else
            MapPath = Path.GetDirectoryName(MapFileName)
            MapPath_old = MapPath
        End If
        'マップビットマッップパスの設定
        MapBitmapPath = MapPath & "\Bitmap\Map\"
        ' If the map folder has no Bitmap\Map, the one under its parent folder is tried. Example:
        ' MapPath "C:\Game\Maps" gives "C:\Game\Bitmap\Map\". The scan stops on the "\" or "/",
        ' so Left keeps it.
        If Dir(MapBitmapPath, FileAttribute.Directory) = "" And InStr(MapBitmapPath, "\") > 2 Then
            Dim branch As Short = Len(MapPath)
            Do While Mid(MapPath, branch, 1) Like "[!\/]"
                branch = branch - 1
            Loop : MapBitmapPath = Left(MapPath, branch) & "Bitmap\Map\"
        End If
        ' An empty MapBitmapPath turns off every map-side search below and in RegisterBitmap.
        If Len(Dir(MapBitmapPath, FileAttribute.Directory)) = 0 Then MapBitmapPath = ""
        '地形データファイルパス設定
        If MapPath = "" Then
            MapDataPath = ""
        Else
            'マップファイルが直下に設置されているか否か
            MapDataPath = MapPath & "\Data\System\"
            If Dir(MapDataPath, FileAttribute.Normal) = "" Then
                Dim branch As Short = Len(MapPath)
                Do While Mid(MapPath, branch, 1) Like "[!\/]"
                    branch = branch - 1
                Loop : MapDataPath = Left(MapPath, branch) & "Data\System\terrain.txt"
                ' The parent-folder file is dropped when it is the application's own terrain.txt,
                ' which is loaded unconditionally below and would otherwise be loaded twice.
                If LCase(MapDataPath) = LCase(My.Application.Info.DirectoryPath & "\Data\System\terrain.txt") Then MapDataPath = ""
            Else : MapDataPath = MapPath & "\Data\System\terrain.txt"
            End If
            ' Dir with the Directory attribute still lists files, so the path is kept only when
            ' the file itself is found.
            If Len(Dir(MapDataPath, FileAttribute.Directory)) = 0 Then MapDataPath = ""
        End If

        ' The application's terrain data is required, and End stops the program without it; the
        ' map's own terrain.txt is loaded on top of it afterwards.
        TDList.Clear()
        If FileExists(My.Application.Info.DirectoryPath & "\Data\System\terrain.txt") Then
            TDList.Load(My.Application.Info.DirectoryPath & "\Data\System\terrain.txt")
        Else
            MsgBox("地形データファイル「Data\System\terrain.txt」が見つかりません")
            End
        End If
        If FileExists(MapDataPath) And Not MapDataPath = "" Then
            TDList.Load(MapDataPath)
        End If

        '初期化
        TC_List(SELECT_FILENUM).Clear()
        TC_List(SELECT_CONFIG).Clear()
        TB_Table.Clear()
        ReDim RegistAList(0)
        TerrainNumAList.Clear()
        TerrainNameList.Clear()
        TerrainListID.Clear()
        BitmapIDCounter = 0

        '一時的にエラー機能を解除
        On Error GoTo 0

        With frmMain.cboTerrainList
            ' The combo box is hidden while items are added and shown again at the end.
            .Visible = False
            .Items.Clear()
            BitmapIDCounter = 0

            ' Static keeps these arrays alive between calls; both are resized before use on each
            ' call.
            Static loadTD() As ArrayList
            Static subTD() As ArrayList
            ReDim loadTD(0)
            MaxTerrain = 0

            Dim n As Short = 0
            ' Counting pass. Terrains with the "エディタ非表示" feature are skipped here and in the
            ' second pass, so the entry count found here matches the entries created there.
            For LoadID As Short = 0 To TDList.Count - 1
                TerrainID = TDList.OrderedID(LoadID)
                If TDList.IsFeatureAvailable(TerrainID, "エディタ非表示") Then Continue For

                BmpFileCnt(0) = 0 : BmpFileCnt(1) = 0

                'ビットマップの登録を行う
                Fname = My.Application.Info.DirectoryPath & "\Bitmap\Map\" & TDList.Bitmap(TerrainID)
                ' Searched in order: the bitmap-named subfolder of the application's Bitmap\Map,
                ' then that folder itself, then the same two places under the map's bitmap path
                ' unless the map lives in the application folder.
                SearchMapChip_pre(Fname, LoadID)
                Fname = My.Application.Info.DirectoryPath & "\Bitmap\Map"
                SearchMapChip_pre(Fname, LoadID)

                'マップ設定がディレクトリ未設定ならパスを抜ける
                If MapPath = My.Application.Info.DirectoryPath Then
                ElseIf MapBitmapPath <> "" Then
                    Fname = MapBitmapPath & "\" & TDList.Bitmap(TerrainID)
                    SearchMapChip_pre(Fname, LoadID)
                    SearchMapChip_pre(MapBitmapPath, LoadID)
                End If

                files = 0
                Do While files <= 1
                    ' Each sign that has at least one chip file adds one entry, so a terrain adds
                    ' 0, 1 or 2.
                    If BmpFileCnt(files) > 0 Then MaxTerrain = MaxTerrain + 1
                    files = files + 1
                Loop

            Next LoadID
            ReDim loadTD(MaxTerrain - 1)
            ReDim subTD(MaxTerrain - 1)
            For n = 0 To MaxTerrain - 1
                loadTD(n) = New ArrayList
                subTD(n) = New ArrayList
            Next n

            ' Building pass, which must walk the terrains in the same order and with the same
            ' skips as the counting pass.
            For LoadID As Short = 0 To TDList.Count - 1
                TerrainID = TDList.OrderedID(LoadID)
                If TDList.IsFeatureAvailable(TerrainID, "エディタ非表示") Then Continue For

                ' The progress bar width scales to BAR_LEN pixels. Example: 30 of 120 terrains
                ' gives 60.
                bar_prog = bar_prog + 1 : Loading.Size = (bar_prog / TDList.Count) * BAR_LEN
                frmMain.guideLab.Refresh()

                'ビットマップの登録を行う
                ChipFileList.Clear()
                ' BmpFileList(1) is a clone, so the two sign lists are separate ArrayLists even
                ' though both start out from ChipFileList.
                BmpFileList(0) = ChipFileList : BmpFileList(0).Clear()
                BmpFileList(1) = ChipFileList.Clone : BmpFileList(1).Clear()
                BmpFileCnt(0) = 0 : BmpFileCnt(1) = 0

                Fname = My.Application.Info.DirectoryPath & "\Bitmap\Map\" & TDList.Bitmap(TerrainID)
                SearchMapChip(Fname, LoadID)
                Fname = My.Application.Info.DirectoryPath & "\Bitmap\Map"
                SearchMapChip(Fname, LoadID)

                'マップ設定がディレクトリ未設定ならパスを抜ける
                If MapPath = My.Application.Info.DirectoryPath Then
                ElseIf MapBitmapPath <> "" Then
                    Fname = MapBitmapPath & "\" & TDList.Bitmap(TerrainID)
                    SearchMapChip(Fname, LoadID)
                    SearchMapChip(MapBitmapPath, LoadID)
                End If

                files = 0
                Do While files <= 1
                    If BmpFileCnt(files) > 0 Then
                        ' Entries are created plain side first (files 0) and local side second, so
                        ' each TID here lines up with the combo box item and TerrainNameList key
                        ' added with it.
                        TerrainListID.Add(LoadID)
                        If files = 0 Then
                            .Items.Add(TDList.Name(TerrainID))
                            TerrainNameList.Add(TDList.Name(TerrainID), TID)
                        Else
                            .Items.Add(TDList.Name(TerrainID) & "(ローカル)")
                            TerrainNameList.Add(TDList.Name(TerrainID) & "(ローカル)", TID)
                        End If

                        ' Insertion sort: the list for chips of 0 and above stays ascending, and
                        ' the negative list descending (-1, -2, -3). A file seen in several
                        ' folders is added only once because of the Contains check. SecID
                        ' remembers the last insert position and splits the search there, and a
                        ' number not appended at the end always has a larger (or, for negatives,
                        ' smaller) item ahead of it, so it is always inserted.
                        SecID = 0
                        For i = 0 To BmpFileCnt(files) - 1
                            SelectNum = BmpFileList(files).Item(i)
                            If Not loadTD(TID).Contains(SelectNum) Then
                                ' Example for the ascending side, arrivals 5, 2, 9, 3: 5 starts
                                ' the list; 2 is inserted at 0; 9 is appended; 3 is greater than
                                ' item 0 (2), so the search runs from 1 and inserts before 5,
                                ' giving 2, 3, 5, 9.
                                If loadTD(TID).Count = 0 Then
                                    loadTD(TID).Add(SelectNum)
                                Else
                                    If SelectNum >= 0 Then
                                        If loadTD(TID).Item(loadTD(TID).Count - 1) < SelectNum Then
                                            loadTD(TID).Add(SelectNum)
                                        Else
                                            If SelectNum > loadTD(TID).Item(SecID) Then
                                                For j = SecID + 1 To loadTD(TID).Count - 1
                                                    If SelectNum < loadTD(TID).Item(j) Then
                                                        loadTD(TID).Insert(j, SelectNum)
                                                        SecID = j : Exit For
                                                    End If
                                                Next
                                            Else
                                                For j = 0 To SecID
                                                    If SelectNum < loadTD(TID).Item(j) Then
                                                        loadTD(TID).Insert(j, SelectNum)
                                                        SecID = j : Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Else
                                        If loadTD(TID).Item(loadTD(TID).Count - 1) > SelectNum Then
                                            loadTD(TID).Add(SelectNum)
                                        Else
                                            If SelectNum < loadTD(TID).Item(SecID) Then
                                                For j = SecID + 1 To loadTD(TID).Count - 1
                                                    If SelectNum > loadTD(TID).Item(j) Then
                                                        loadTD(TID).Insert(j, SelectNum)
                                                        SecID = j : Exit For
                                                    End If
                                                Next
                                            Else
                                                For j = 0 To SecID
                                                    If SelectNum > loadTD(TID).Item(j) Then
                                                        loadTD(TID).Insert(j, SelectNum)
                                                        SecID = j : Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next i
                        ' The stored list is loadTD(TID) itself, at index TID, because
                        ' TerrainNumAList was cleared and gets exactly one list per entry.
                        TerrainNumAList.Add(loadTD(TID))

                        '0の地形ページは登録した
                        max_block = (loadTD(TID).Count - 1) \ TER_SLCT_SIZE
                        tmp_select_list.Max = max_block
                        ReDim tmp_select_list.Number(max_block, SELECT_WINDOW_X - 1, SELECT_WINDOW_Y - 1)
                        page_max = 0
                        For i = 0 To max_block
                            x = 0 : y = 0
                            ' Fills the left three columns row by row for the first 24 chips of a
                            ' page, then the right three columns the same way. Example: index 25
                            ' lands at (4, 0) and index 27 at (3, 1). page_max carries across
                            ' pages, so page 1 starts at chip 48, and cells past the last chip get
                            ' NO_FILE.
                            For j = 0 To TER_SLCT_SIZE - 1
                                If x = 3 And j <= 24 Then
                                    y = y + 1 : x = 0
                                End If
                                If x = 6 Then y = y + 1 : x = 3
                                If y = 8 Then x = 3 : y = 0
                                If page_max < loadTD(TID).Count Then
                                    tmp_select_list.Number(i, x, y) = loadTD(TID).Item(page_max)
                                Else : tmp_select_list.Number(i, x, y) = NO_FILE
                                End If
                                page_max = page_max + 1 : x = x + 1
                            Next j
                        Next i
                        ' Adding the structure stores a copy, but Number is an array reference.
                        ' Without a config file, both TC_List lists therefore share one array.
                        ' Parsing a config file ReDims Number, which gives the config copy an
                        ' array of its own.
                        TC_List(SELECT_FILENUM).Add(tmp_select_list)

                        'ローカル config の地形ページは未登録ならば論理アドレスを参照する
                        If files = 0 Then
                            SelectConfig = My.Application.Info.DirectoryPath & "\Bitmap\Map\" & TDList.Bitmap(TerrainID) & "\SelectConfig.txt"
                            SelectFile = Dir(My.Application.Info.DirectoryPath & "\Bitmap\Map\" & TDList.Bitmap(TerrainID) & "\SelectConfig.txt", FileAttribute.Normal)
                        Else
                            SelectConfig = MapBitmapPath & "\" & TDList.Bitmap(TerrainID) & "\SelectConfig.txt"
                            SelectFile = Dir(MapBitmapPath & "\" & TDList.Bitmap(TerrainID) & "\SelectConfig.txt", FileAttribute.Normal)
                        End If
                        ' Without SelectConfig.txt, tmp_select_list still holds the pages just
                        ' built, so TC_List(SELECT_CONFIG) gets the same layout as
                        ' TC_List(SELECT_FILENUM).
                        If Len(SelectFile) > 0 Then
                            SubChipFileList.Clear()
                            ' Config files are read as Shift-JIS.
                            Using stream_reader As New StreamReader(SelectConfig, System.Text.Encoding.GetEncoding("Shift-JIS"))
                                Do
                                    buf = stream_reader.ReadLine()
                                    ' Lines containing "#" anywhere, or with 10 characters or
                                    ' fewer, are skipped. Each kept line is read as six
                                    ' comma-separated numbers: the first before the first comma,
                                    ' then four more from the next four comma-separated fields,
                                    ' then the remainder as the sixth. Example: "1,2,3,4,5,6" adds
                                    ' 1 through 6.
                                    If InStr(buf, "#") = 0 And Len(buf) > 10 Then
                                        SubChipFileList.Add(CShort(Mid(buf, 1, InStr(buf, ",") - 1)))
                                        tmpString = buf
                                        For loop_element = 1 To 5
                                            tmpString = Mid(tmpString, InStr(tmpString, ",") + 1, Len(tmpString) - InStr(tmpString, ","))
                                            If loop_element < LOAD_LINE_MAX + 1 Then
                                                SubChipFileList.Add(CShort(Mid(tmpString, 1, InStr(tmpString, ",") - 1)))
                                            Else : SubChipFileList.Add(CShort(tmpString))
                                            End If
                                        Next loop_element
                                    End If
                                Loop Until stream_reader.EndOfStream
                            End Using

                            ' Config pages are filled row-major, six cells per row, so each kept
                            ' line becomes one grid row and eight lines make a page. A file with
                            ' no kept lines gives max_block 0, because (0 - 1) \ 48 truncates to
                            ' 0, and that page is all empty cells. A number with no chip file for
                            ' this entry is an empty cell too.
                            max_block = (SubChipFileList.Count - 1) \ TER_SLCT_SIZE
                            tmp_select_list.Max = max_block
                            ReDim tmp_select_list.Number(max_block, SELECT_WINDOW_X - 1, SELECT_WINDOW_Y - 1)
                            page_max = 0
                            For i = 0 To max_block
                                x = 0 : y = 0
                                For j = 0 To TER_SLCT_SIZE - 1
                                    If page_max < SubChipFileList.Count AndAlso loadTD(TID).Contains(SubChipFileList.Item(page_max)) Then
                                        tmp_select_list.Number(i, x, y) = SubChipFileList.Item(page_max)
                                    Else : tmp_select_list.Number(i, x, y) = NO_FILE
                                    End If
                                    page_max = page_max + 1 : x = x + 1
                                    If x = SELECT_WINDOW_X Then y = y + 1 : x = 0
                                Next j
                            Next i
                        End If

                        '地形ページをローカル地形データに登録する
                        TC_List(SELECT_CONFIG).Add(tmp_select_list)
                        TID = TID + 1
                    End If
                    files = files + 1
                Loop

            Next LoadID

            ' Every entry starts with -1, so its images are loaded on first display.
            ReDim RegistAList(TID)
            For i = 0 To TID
                RegistAList(i) = -1
            Next

            ' Selecting the first item only happens when at least one entry was created.
            If .Items.Count > 0 Then .SelectedIndex = 0
            .Visible = True
        End With
        Loading.Visible = False
        frmMain.guideLab.Refresh() : RefreshBlock = False
    End Sub


    ''' <summary>
    ''' Counting twin of SearchMapChip: it applies the same file filter but only raises BmpFileCnt.
    ''' tno is a position in TDList's ordering, not a terrain ID. Because file_path is ByRef,
    ''' trimming a drive root also changes the caller's variable.
    ''' </summary>
    Sub SearchMapChip_pre(ByRef file_path As String, ByVal tno As Short)
        Dim selectNum As Short
        Dim condition As String
        Dim FileName As String
        Dim MapChip As WIN32_FIND_DATA
        Dim SearchHandle As Integer
        Dim order_id As Short
        order_id = TDList.OrderedID(tno)
        'ドライブ直下ならそのままでいい
        If Len(file_path) = 3 And file_path Like "[a-zA-Z]:\" Then
            file_path = Left(file_path, 2)
        End If

        ' The wildcard finds every .bmp starting with the bitmap name; the Like and TryParse tests
        ' below narrow that to names followed only by a number.
        condition = file_path & "\" & TDList.Bitmap(order_id) & "*.bmp"
        SearchHandle = FindFirstFile(condition, MapChip)
        ' A missing folder or no match gives INVALID_HANDLE_VALUE, and the folder is simply
        ' skipped.
        If SearchHandle = INVALID_HANDLE_VALUE Then
            Exit Sub
        End If

        Do
            FileName = New String(MapChip.cFileName)
            ' cFileName is a fixed-size, zero-terminated buffer, so the name is cut at the first
            ' Chr(0).
            FileName = Mid(FileName, 1, InStr(FileName, Chr(0)) - 1)
            ' The chip number is the text between the bitmap name and ".bmp". Example: for
            ' bitmap "plain", "plain0012.bmp" gives 12 and "plain-3.bmp" gives -3, while
            ' "plain0012_old.bmp" holds no number and is passed over. This pass only counts, and it
            ' must accept the same files as SearchMapChip so MaxTerrain matches the entries made.
            'ファイル名称にマルチバイトが含まれている場合の回避
            If LCase(FileName) Like LCase(TDList.Bitmap(order_id)) & "[-0-9]*.bmp" AndAlso Short.TryParse(Mid(FileName, Len(TDList.Bitmap(order_id)) + 1, Len(FileName) - Len(TDList.Bitmap(order_id)) - 4), selectNum) Then
                If selectNum >= 0 Then
                    BmpFileCnt(0) += 1
                Else : BmpFileCnt(1) += 1
                End If
            End If

        Loop Until FindNextFile(SearchHandle, MapChip) = 0

        SearchHandle = FindClose(SearchHandle)
    End Sub

    ''' <summary>
    ''' Records the chip numbers of matching files into BmpFileList by sign, using the same filter
    ''' as SearchMapChip_pre; a file found in several searched folders is recorded each time.
    ''' </summary>
    Sub SearchMapChip(ByRef file_path As String, ByVal tno As Short)
        Dim selectNum As Short
        Dim FileName As String
        Dim condition As String
        Dim MapChip As WIN32_FIND_DATA
        Dim SearchHandle As Integer
        Dim order_id As Short = TDList.OrderedID(tno)
        'ドライブ直下ならそのままでいい
        If Len(file_path) = 3 And file_path Like "[a-zA-Z]:\" Then
            file_path = Left(file_path, 2)
        End If

        condition = file_path & "\" & TDList.Bitmap(order_id) & "*.bmp"
        SearchHandle = FindFirstFile(condition, MapChip)
        If SearchHandle = INVALID_HANDLE_VALUE Then
            Exit Sub
        End If

        Do
            FileName = New String(MapChip.cFileName)
            FileName = Mid(FileName, 1, InStr(FileName, Chr(0)) - 1)
            'ファイル名称にマルチバイトが含まれている場合の回避
            If LCase(FileName) Like LCase(TDList.Bitmap(order_id)) & "[-0-9]*.bmp" AndAlso Short.TryParse(Mid(FileName, Len(TDList.Bitmap(order_id)) + 1, Len(FileName) - Len(TDList.Bitmap(order_id)) - 4), selectNum) Then
                If selectNum < 0 Then
                    BmpFileList(1).Add(selectNum)
                    BmpFileCnt(1) += 1
                Else
                    BmpFileList(0).Add(selectNum)
                    BmpFileCnt(0) += 1
                End If
            End If

        Loop Until FindNextFile(SearchHandle, MapChip) = 0
        SearchHandle = FindClose(SearchHandle)
    End Sub

    ''' <summary>
    ''' Redraws the selection page of the entry whose combo box label is Name, and updates the
    ''' terrain labels. Page is a relative step, so 1 and -1 page forward and back. The entry's
    ''' images are loaded first if needed.
    ''' </summary>
    Public Sub SelectTerrainType(ByRef Name As String, Optional ByRef Page As Short = 0)
        'セレクトされたファイル名の決定を行う
        Dim Cterrain As Short = 0, selected_pos As Short = 0, config_no As Short = 0, Item_No As Short = 0
        Dim cgraphicsTarget As Graphics = Graphics.FromImage(TerrainBitmapField)
        Dim graphicsRect As New Rectangle
        Dim cx, cy, zno As Short, modname As String
        Dim select_list As TerrainSelectList
        graphicsRect.Width = 32 : graphicsRect.Height = 32

        'どのコンフィグリストを参照するかを決定する
        'レンダリングするときはアプリケーションフォルダにある
        'コンフィグファイルを優先的に使用する

        If TerrainNameList.ContainsKey(Name) Then
            modname = Name
        Else : modname = Name & "(ローカル)"
        End If

        ' CurrentTerrain is set from this entry number, and GetTerrainChipNumber uses it to find
        ' the page it reads.
        Cterrain = TerrainNameList.Item(Name)
        selected_pos = TDList.OrderedID(TerrainListID.Item(Cterrain))
        If SelectTypeConfig Then config_no = SELECT_CONFIG
        select_list = TC_List(config_no).Item(Cterrain)

        CurrentTerrain = Cterrain
        ' CurrentPage is kept across entries and wraps at both ends. Example: Max 2, CurrentPage
        ' 2, Page 1 gives 3, which wraps to 0; switching from page 3 to an entry with Max 1 also
        ' restarts at 0.
        CurrentPage = CurrentPage + Page

        If CurrentPage > select_list.Max Then
            CurrentPage = 0
        ElseIf CurrentPage < 0 Then
            CurrentPage = select_list.Max
        End If

        Item_No = 0
        ' GetTerrainBitmap depends on RegistAList, so images are registered before any cell is
        ' drawn.
        If RegistAList(Cterrain) < 0 Then RegisterBitmap(Cterrain)
        cgraphicsTarget.Clear(SystemColors.Control)
        For zno = 0 To TER_SLCT_SIZE - 1
            ' Cells are drawn row-major at 32 pixels each, so zno 13 is cell (1, 2) at pixel (32,
            ' 64). Cells holding NO_FILE stay in the control color.
            cx = zno Mod SELECT_WINDOW_X : cy = zno \ SELECT_WINDOW_X
            Item_No = select_list.Number(CurrentPage, cx, cy)
            If Item_No <> NO_FILE Then
                graphicsRect.X = cx * 32 : graphicsRect.Y = cy * 32
                ' Only the top-left 32 by 32 pixels of each chip image are copied.
                cgraphicsTarget.DrawImage(GetTerrainBitmap(Cterrain, Item_No), graphicsRect, 0, 0, 32, 32, GraphicsUnit.Pixel)
            End If
        Next zno

        ' Pages are shown one-based. Example: CurrentPage 0 of Max 2 reads "(1/3)".
        frmMain.labChipType.Text = TDList.Name(selected_pos) & "(" & CurrentPage + 1 & "/" & select_list.Max + 1 & ")"
        frmMain.labChipBitmap.Text = TDList.Bitmap(selected_pos)
        frmMain.labTerrainAb.Text = TDList.FeatureAllData(selected_pos)
        frmMain.labTerrainType.Text = "ﾀｲﾌﾟ:" & TDList.TerrainClass(selected_pos)
        ' The stored move cost is halved for display. Example: 3 shows as 1.5.
        frmMain.labTerrainCost.Text = "ｺｽﾄ:" & TDList.MoveCost(selected_pos) / 2
        ' CInt rounds the hit and damage modifiers to whole percentages.
        frmMain.labTerrainEva.Text = "回避:" & CStr(CInt(TDList.HitMod(selected_pos))) & "%"
        frmMain.labTerrainDamage.Text = "防御:" & CStr(CInt(TDList.DamageMod(selected_pos))) & "%"
        frmMain.picTerrainBitmap.Refresh()
        frmMain.labChipType.Refresh() : frmMain.labChipBitmap.Refresh() : frmMain.labTerrainAb.Refresh()
        frmMain.labTerrainType.Refresh() : frmMain.labTerrainCost.Refresh() : frmMain.labTerrainEva.Refresh()
        frmMain.labTerrainDamage.Refresh()
        CurrentTerrain = Cterrain
        cgraphicsTarget.Dispose()
    End Sub

    ''' <summary>
    ''' Draws one chip into CurrentBitmapField and records it as the current choice. With opt 0, ID
    ''' is an entry number; otherwise ID is a TDList terrain ID and the sign of sub_id picks the
    ''' plain or local entry. sub_id is the chip number, turned into an offset with IndexOf.
    ''' </summary>
    Sub SelectTerrain(ByVal ID As Short, ByVal sub_id As Short, Optional ByVal opt As Short = 0)
        Dim cgraphicsTarget As Graphics = Graphics.FromImage(CurrentBitmapField)
        Dim LTid As Short, SubName As String, TerrainID As Short
        Dim tmpList As ArrayList, SubID As Short
        Dim graphicsRect As New Rectangle
        graphicsRect.Width = 32 : graphicsRect.Height = 32
        graphicsRect.X = 0 : graphicsRect.Y = 0
        Dim localname As String

        'SelectedTerrainのIDにビットマップを登録
        If opt = 0 Then
            TerrainID = TDList.OrderedID(TerrainListID.Item(ID))
            LTid = ID
        Else
            TerrainID = ID
            SubName = TDList.Name(ID)
            If sub_id >= 0 Then
                localname = SubName
            Else : localname = SubName & "(ローカル)"
            End If
            LTid = TerrainNameList.Item(localname)
        End If
        tmpList = TerrainNumAList.Item(LTid)
        SubID = tmpList.IndexOf(sub_id)
        ' Images are registered on first use, because the TB_Table index below is the entry's run
        ' start plus the chip's offset.
        If RegistAList(LTid) < 0 Then RegisterBitmap(LTid)
        ' SelectedTerrain receives the TDList terrain ID and CurrentBitmap the chip number, not
        ' the entry number or offset.
        SelectedTerrain = TerrainID
        CurrentBitmap = sub_id
        frmMain.deleteButton.BackColor = SystemColors.Control
        cgraphicsTarget.DrawImage(TB_Table.Item(RegistAList(LTid) + SubID), graphicsRect, 0, 0, 32, 32, GraphicsUnit.Pixel)
        frmMain.picCurrent.Refresh()
        frmMain.picTerrainBitmap.Refresh()
        cgraphicsTarget.Dispose()
    End Sub

    ''' <summary>
    ''' Loads one image per chip of entry ID, in the entry's sorted order, appending them to
    ''' TB_Table from BitmapIDCounter on, so the k-th chip's image sits at RegistAList(ID) + k.
    ''' Callers invoke it only while RegistAList(ID) is below 0.
    ''' </summary>
    Public Sub RegisterBitmap(ByVal ID As Short)
        Dim loop_cnt As Short
        Dim sflag As Boolean, select_path As String = ""
        Dim cselectNum As ArrayList = TerrainNumAList.Item(ID)
        Dim bar_len As Short = 220, bitmap_name As String = "", FileName1 As String, FileName2 As String, FileName3 As String
        Dim bar_prog As Short = 0
        Dim TerrainID As Short
        Loading.X = 128 : Loading.Size = 1
        frmMain.guideLab.Text = "マップチップ画像ローディング中"
        Loading.Visible = True

        '現在選択されている地形が何を参照しているのか
        'テーブルを探索して検索しマップデータ側に
        'ビットマップを関連付ける。
        RegistAList(ID) = BitmapIDCounter
        TerrainID = TDList.OrderedID(TerrainListID.Item(ID))
        bitmap_name = TDList.Bitmap(TerrainID)
        For loop_cnt = 0 To cselectNum.Count - 1
            bar_prog = bar_prog + 1
            Loading.Size = (bar_prog / cselectNum.Count) * bar_len
            frmMain.guideLab.Refresh()
            ' Three candidate names per chip. Example, bitmap "plain" and chip 7:
            ' "plain\plain0007.bmp", "plain0007.bmp", then "plain7.bmp"; chip -3 gives "-0003" for
            ' the first two. The map bitmap path is tried before the application's Bitmap\Map.
            FileName1 = bitmap_name & "\" & bitmap_name & VB6.Format(cselectNum.Item(loop_cnt), "0000") & ".bmp"
            FileName2 = bitmap_name & VB6.Format(cselectNum.Item(loop_cnt), "0000") & ".bmp"
            FileName3 = bitmap_name & VB6.Format(cselectNum.Item(loop_cnt), "") & ".bmp"
            sflag = False
            If MapBitmapPath <> "" Then
                'マップ設定がディレクトリ未設定ならパスを抜ける
                If Len(Dir(MapBitmapPath & "\" & FileName1, FileAttribute.Normal)) > 0 Then
                    select_path = MapBitmapPath & FileName1
                    sflag = True
                ElseIf Len(Dir(MapBitmapPath & "\" & FileName2, FileAttribute.Normal)) > 0 Then
                    select_path = MapBitmapPath & FileName2
                    sflag = True
                ElseIf Len(Dir(MapBitmapPath & FileName3, FileAttribute.Normal)) > 0 Then
                    select_path = MapBitmapPath & FileName3
                    sflag = True
                End If
            End If

            'マップ側でセットされていなかったので
            'フォルダを確認してビットマップを取得
            If sflag = False Then
                If Len(Dir(My.Application.Info.DirectoryPath & "\Bitmap\Map\" & FileName1, FileAttribute.Normal)) > 0 Then
                    select_path = My.Application.Info.DirectoryPath & "\Bitmap\Map\" & FileName1
                    sflag = True
                ElseIf Len(Dir(My.Application.Info.DirectoryPath & "\Bitmap\Map\" & FileName2, FileAttribute.Normal)) > 0 Then
                    select_path = My.Application.Info.DirectoryPath & "\Bitmap\Map\" & FileName2
                    sflag = True
                ElseIf Len(Dir(My.Application.Info.DirectoryPath & "\Bitmap\Map\" & FileName3, FileAttribute.Normal)) > 0 Then
                    select_path = My.Application.Info.DirectoryPath & "\Bitmap\Map\" & FileName3
                    sflag = True
                End If
            End If
            ' A chip under none of the three names gets the blank chip, so that the entry's later
            ' chips keep their offsets in TB_Table.
            TB_Table.Add(If(sflag, Image.FromFile(Replace(select_path, "\", "/")), frmMain.whiteLab.Image))
            ' One increment per added image keeps the counter equal to the next TB_Table index,
            ' also when the blank chip was used.
            BitmapIDCounter = BitmapIDCounter + 1
        Next loop_cnt

        ' Hides the loading bar that this method showed at its start.
        Loading.Visible = False
        frmMain.guideLab.Refresh()
    End Sub
End Class
