''' <summary>
''' Checks that map files survive a save and a load, and that saving, resizing, starting a new map
''' and closing ask the right questions. Each test first builds a scenario folder of its own with
''' OpenScenario, then drives the editor's module-level state. Dialogs are answered by DialogAnswers
''' in the order they appear. The checks then read MapData, MapFileVer, MapFileName, the bitmaps and
''' the window title. Because every test reads and changes the same global state, test
''' parallelization is disabled.
''' </summary>
Public Class FileTests
    <Fact> Public Sub EachFormatIsReadBack()
        Dim folder As String = Path.GetDirectoryName(OpenScenario())
        For ver As Short = MAP_TYPE_VER1 To MAP_TYPE_VER3
            ' Each save gets its own DialogAnswers, so a box left unanswered by one save cannot
            ' use up the next save's answer.
            Using answers As New DialogAnswers("OK")
                SaveMapData(Path.Combine(folder, "v" & ver & ".map"), ver)
            End Using
        Next
        For ver As Short = MAP_TYPE_VER1 To MAP_TYPE_VER3
            ' NewMap resets to an untitled 20×20 map, so every value checked below has to come
            ' from the file just loaded, not from the previous pass.
            NewMap()
            LoadMapData(Path.Combine(folder, "v" & ver & ".map"))

            Assert.Equal(CStr(ver), MapFileVer)
            Assert.Equal(New Short() {20, 20}, {MapWidth, MapHeight})
            Assert.Equal(20, MapData(LAYER_BASE, 2, 3, TERRAIN_TYPE))
            ' Only the third format keeps the top layer, so cell (1,1) reads back as -1 there and
            ' as NO_FILE for the older formats.
            Assert.Equal(If(ver = MAP_TYPE_VER3, CShort(-1), NO_FILE), MapData(LAYER_TOP, 1, 1, TERRAIN_NUM))
        Next
    End Sub

    <Fact> Public Sub HeaderlessMapIsTwentyByTwenty()
        ' The map lies in a folder below the scenario's Data and Bitmap.
        Dim map As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(OpenScenario()), "maps")).FullName, "old.map")
        ' The file has no header: 399 lines of "1,0" plus a closing "0,0" make 400 cells, which is
        ' 20 × 20. The test expects that last line to land in (20,20) and the first in (1,1).
        File.WriteAllText(map, String.Join(vbCrLf, Enumerable.Repeat("1,0", 399)) & vbCrLf & "0,0" & vbCrLf)
        LoadMapData(map)

        Assert.Equal("1", MapFileVer)
        Assert.Equal(New Short() {1, 0}, {MapData(LAYER_BASE, 1, 1, TERRAIN_TYPE), MapData(LAYER_BASE, 20, 20, TERRAIN_TYPE)})
        Assert.Equal(NO_FILE, MapData(LAYER_TOP, 20, 20, TERRAIN_NUM))
        ' Pixel samples the centre of a 32-pixel cell, so (20,20) is read at (624,624). Red is the
        ' chip for terrain 0 chip 0.
        Assert.Equal(Color.Red.ToArgb(), Pixel(MapBitmapField_Base, 20, 20))
    End Sub

    <Fact> Public Sub LargerMapKeepsCellsAndFillsFromTheFirst()
        OpenScenario()
        Using answers As New DialogAnswers(New Size(25, 22))
            ChangeMapSize()
        End Using

        Assert.Equal(New Short() {25, 22}, {MapWidth, MapHeight})
        Assert.Equal(20, MapData(LAYER_BASE, 2, 3, TERRAIN_TYPE))
        ' The new corner (25,22) gets base terrain 0 chip 0 and an empty top, while old cells such
        ' as base (2,3) and top (1,1) keep their values.
        Assert.Equal(New Short() {0, 0, NO_FILE}, {MapData(LAYER_BASE, 25, 22, TERRAIN_TYPE), MapData(LAYER_BASE, 25, 22, TERRAIN_NUM), MapData(LAYER_TOP, 25, 22, TERRAIN_NUM)})
        Assert.Equal(-1, MapData(LAYER_TOP, 1, 1, TERRAIN_NUM))
        Assert.True(IsChanged)
    End Sub

    <Fact> Public Sub SaveWarnsWhenTheTopLayerWouldBeLost()
        Dim map As String = OpenScenario()
        IsChanged = True
        ' Marking the file as format 2 while top cell (1,1) holds a chip makes OverFileSave warn.
        ' "Yes" saves it as format 3 with a "Layer" section instead.
        MapFileVer = CStr(MAP_TYPE_VER2)
        Using answers As New DialogAnswers("Yes", "OK")
            Assert.True(OverFileSave())
            Assert.Contains("上部レイヤの情報が失われます", answers.Texts(0))
        End Using
        Assert.Equal("3", MapFileVer)
        Assert.Contains("""Layer""", File.ReadAllText(map))

        Dim other As String = Path.Combine(Path.GetDirectoryName(map), "other.map")
        MapFileVer = CStr(MAP_TYPE_VER2)
        ' The path answers RenameFileSave's file dialog. "No" refuses the warning, so the file is
        ' written in the old format without a "Layer" section.
        Using answers As New DialogAnswers(other, "No")
            RenameFileSave()
        End Using
        Assert.Equal(other, MapFileName)
        Assert.DoesNotContain("""Layer""", File.ReadAllText(other))

        ' An untitled map takes the format chosen in the warning before its title is set.
        ' Main names the formats; a test may run before it.
        TITLE_VER_STR(MAP_TYPE_VER2) = "2.2" : TITLE_VER_STR(MAP_TYPE_VER3) = "layer"
        Dim untitled As String = Path.Combine(Path.GetDirectoryName(map), "untitled.map")
        MapFileName = "無題"
        MapFileVer = CStr(MAP_TYPE_VER2)
        IsChanged = True : IsTopEdited = True
        ' The untitled map first asks for a path, then gives the layer warning and a final
        ' message.
        Using answers As New DialogAnswers(untitled, "Yes", "OK")
            Assert.True(OverFileSave())
        End Using
        Assert.EndsWith("untitled.map (20×20) layer", Window.Text)
    End Sub

    <Fact> Public Sub LayerDrawEventFileHasTopChips()
        Dim map As String = OpenScenario()
        MapData(LAYER_TOP, 3, 2, TERRAIN_TYPE) = 0
        MapData(LAYER_TOP, 3, 2, TERRAIN_NUM) = 1
        Dim eve As String = Path.ChangeExtension(map, "eve")
        Using answers As New DialogAnswers(eve, "OK")
            SaveLayerDrawEve()
        End Using

        ' Event files are read back in code page 932.
        Dim lines As String() = File.ReadAllLines(eve, Text.Encoding.GetEncoding(932))
        Assert.Contains("ChangeTerrain 1 1 青地(ローカル) 1", lines)
        Assert.Contains("PaintPicture blue-1.bmp 0 0 32 32 透過 背景", lines)
        Assert.Contains("ChangeTerrain 3 2 赤地 1", lines)
        ' PaintPicture places a chip at 32×(x−1), 32×(y−1): cell (3,2) gives 64,32 and cell (1,1)
        ' gives 0,0.
        Assert.Contains("PaintPicture red1.bmp 64 32 32 32 透過 背景", lines)
        ' The label starts with the map's base name, test.
        Assert.Contains("test_上部レイヤ描画実行:", lines)
    End Sub

    <Fact> Public Sub SelectConfigLayoutIsWrittenAndUsed()
        Dim map As String = OpenScenario("SelectConfig.map")
        SetMapSize(12, 8)
        LayerChange()
        MapData(LAYER_TOP, 1, 1, TERRAIN_NUM) = NO_FILE
        MapData(LAYER_TOP, 2, 1, TERRAIN_NUM) = -1
        MapData(LAYER_TOP, 7, 1, TERRAIN_NUM) = -1
        CurrentPage = 0
        TC.SelectTerrainType("青地(ローカル)")
        Dim config As String = Path.Combine(Path.GetDirectoryName(map), "Bitmap/Map/blue/SelectConfig.txt")
        Using answers As New DialogAnswers(config)
            SaveSelectConfig()
        End Using
        Assert.Equal("10000,-1,10000,10000,10000,10000", File.ReadAllLines(config)(0))
        Assert.Equal("-1,10000,10000,10000,10000,10000", File.ReadAllLines(config)(8))

        Window._mnuDisplayItem_6.PerformClick()
        Window._mnuDisplayItem_7.PerformClick()
        TC.SelectTerrainType("青地(ローカル)")
        Assert.True(SelectTypeConfig)
        Assert.Equal("青地(1/2)", Window.labChipType.Text)
        Assert.Equal(NO_FILE, TC.GetTerrainChipNumber(0, 0))
        Assert.Equal(Color.Yellow.ToArgb(), Pixel(TerrainBitmapField, 2, 1))
        Window._mnuDisplayItem_6.PerformClick()
        ' Clicking item 6 again leaves the written layout, and slot (0,0) goes back to chip -1.
        Assert.Equal(-1, TC.GetTerrainChipNumber(0, 0))
    End Sub

    <Fact> Public Sub NewMapAndCloseAskToSaveFirst()
        Dim map As String = OpenScenario()
        SetMapSize(6, 8)
        IsChanged = True
        ' The answers, in order: Cancel the first prompt; Yes to the second, plus OK for its
        ' failure message; No to the third.
        Using answers As New DialogAnswers("Cancel", "Yes", "OK", "No")
            NewFileEdit()
            Assert.Equal(map, MapFileName)
            ' A save that fails, here for want of the map's folder, keeps the map.
            Directory.Delete(Path.GetDirectoryName(map), True)
            NewFileEdit()
            Assert.Equal(map, MapFileName)
            NewFileEdit()
            ' All four answers were used, so each call opened exactly the prompts planned for it.
            Assert.Equal(0, answers.Left)
        End Using
        Assert.Equal("無題", MapFileName)
        ' The new map is 20×20 again, though the old one was 6×8.
        Assert.Contains("無題 (20×20)", Window.Text)
        Assert.Equal(0, MapData(LAYER_BASE, 2, 3, TERRAIN_TYPE))

        Dim form As frmMain = Window
        form.Show()
        IsChanged = True
        Using answers As New DialogAnswers("Cancel")
            ' Cancel on the save prompt stops the close, so the form stays visible.
            form.Close()
            Assert.Equal(0, answers.Left)
        End Using
        Assert.True(form.Visible)
        IsChanged = False
        ' With nothing changed, closing asks nothing and disposes the form.
        form.Close()
        Assert.True(form.IsDisposed)
    End Sub
End Class
