''' <summary>
''' Drives the editing subs through the same globals the main window's handlers use. Tests set
''' selection corners directly, call the copy, paste, paint, fill and layer subs, then check MapData
''' cells, pixel colours of the map and chip bitmaps, and window controls. ChooseChip resets the
''' page before choosing a terrain and chip. PasteAt repeats a paste-target click in its required
''' order: AreaPasteStart, then the four corners, then PasteSelectedArea. The cases include undo
''' after painting, pasting past the map edge, empty chip slots leaving cells untouched, the
''' top-layer eraser, the fill confirmation, page wrapping, stray chip files, saving a display
''' switch, and scrollbars.
''' </summary>
Public Class EditTests
    Private Sub ChooseChip(terrain As String, chip As Short)
        CurrentPage = 0
        TC.SelectTerrainType(terrain)
        TC.SelectTerrain(CurrentTerrain, chip)
    End Sub

    ''' <summary>
    ''' Pastes the copied area with its top left at (x, y), as a click on the map does.
    ''' </summary>
    Private Sub PasteAt(x As Short, y As Short)
        AreaPasteStart()
        SelectedAreaX1 = x : SelectedAreaY1 = y
        SelectedAreaX2 = x + SelectedAreaW : SelectedAreaY2 = y + SelectedAreaH
        PasteSelectedArea()
    End Sub

    <Fact> Public Sub PaintedCellIsUndone()
        OpenScenario()
        ChooseChip("青地", 0)
        ChangeTerrain(5, 6)
        Assert.Equal(New Short() {20, 0}, {MapData(LAYER_BASE, 5, 6, TERRAIN_TYPE), MapData(LAYER_BASE, 5, 6, TERRAIN_NUM)})
        Assert.Equal(Color.Blue.ToArgb(), Pixel(MapBitmapField_Base, 5, 6))
        Assert.True(IsChanged)

        RestoreImage()
        Assert.Equal(0, MapData(LAYER_BASE, 5, 6, TERRAIN_TYPE))
        Assert.Equal(Color.Red.ToArgb(), Pixel(MapBitmapField_Base, 5, 6))
    End Sub

    <Fact> Public Sub MapAreaPastedOverTheEdge()
        OpenScenario()
        AreaCopyStart()
        SelectedAreaX1 = 3 : SelectedAreaY1 = 3 : SelectedAreaX2 = 2 : SelectedAreaY2 = 2
        CopySelectedArea()
        PasteAt(20, 19)

        Assert.Equal(20, MapData(LAYER_BASE, 20, 20, TERRAIN_TYPE))
        Assert.Equal(Color.Blue.ToArgb(), Pixel(MapBitmapField_Base, 20, 20))
        Assert.Equal(0, MapData(LAYER_BASE, 20, 19, TERRAIN_TYPE))
    End Sub

    <Fact> Public Sub ChipWindowAreaLeavesCellsOfEmptySlots()
        OpenScenario()
        ChooseChip("赤地", 0)
        MapData(LAYER_BASE, 7, 5, TERRAIN_TYPE) = 20
        AreaCopyStart()
        SelectedAreaX1 = 1 : SelectedAreaY1 = 1 : SelectedAreaX2 = 3 : SelectedAreaY2 = 1
        CopySelectedChipArea()
        PasteAt(5, 5)

        Assert.Equal(New Short() {0, 1}, {MapData(LAYER_BASE, 6, 5, TERRAIN_TYPE), MapData(LAYER_BASE, 6, 5, TERRAIN_NUM)})
        Assert.Equal(Color.Lime.ToArgb(), Pixel(MapBitmapField_Base, 6, 5))
        Assert.Equal(20, MapData(LAYER_BASE, 7, 5, TERRAIN_TYPE))
    End Sub

    <Fact> Public Sub EraserEmptiesTopCellsOnly()
        OpenScenario()
        LayerChange()
        Assert.True(Window.deleteButton.Enabled)
        LayerDeleteStart()
        ChangeTerrain(1, 1)
        Assert.Equal(New Short() {NO_FILE, NO_FILE}, {MapData(LAYER_TOP, 1, 1, TERRAIN_TYPE), MapData(LAYER_TOP, 1, 1, TERRAIN_NUM)})
        Assert.NotEqual(Color.Yellow.ToArgb(), Pixel(MapBitmapField_Top, 1, 1))

        ' Back on the base layer, the eraser gives way to the base chip at (1,1).
        LayerChange()
        Assert.False(Window.deleteButton.Enabled)
        Assert.Equal(New Short() {0, 0}, {SelectedTerrain, CurrentBitmap})
    End Sub

    <Fact> Public Sub FillAllMapAsksFirst()
        OpenScenario()
        ChooseChip("赤地", 1)
        Using answers As New DialogAnswers("No", "Yes")
            FillAllMap()
            Assert.Equal(20, MapData(LAYER_BASE, 2, 3, TERRAIN_TYPE))
            FillAllMap()
            Assert.Equal(0, answers.Left)
        End Using
        Assert.Equal(New Short() {0, 1}, {MapData(LAYER_BASE, 2, 3, TERRAIN_TYPE), MapData(LAYER_BASE, 2, 3, TERRAIN_NUM)})
        Assert.Equal(Color.Lime.ToArgb(), Pixel(MapBitmapField_Base, 20, 20))
        RestoreImage()
        Assert.Equal(20, MapData(LAYER_BASE, 2, 3, TERRAIN_TYPE))
    End Sub

    <Fact> Public Sub PagingWrapsBothWays()
        Dim folder As String = Path.GetDirectoryName(OpenScenario())
        For n As Integer = 0 To 48
            MakeChip(folder, "blue" & n.ToString("0000"), Color.Blue)
        Next
        TC.MakeTerrainList()
        ChooseChip("青地", 0)
        Assert.Equal("青地(1/2)", Window.labChipType.Text)
        TC.SelectTerrainType("青地", -1)
        Assert.Equal("青地(2/2)", Window.labChipType.Text)
        Assert.Equal(48, TC.GetTerrainChipNumber(0, 0))
        TC.SelectTerrainType("青地", 1)
        Assert.Equal("青地(1/2)", Window.labChipType.Text)
    End Sub

    <Fact> Public Sub ChipFilesOutsideTheLoadedNamesKeepTheChipWindowInOrder()
        Dim folder As String = Path.GetDirectoryName(OpenScenario())
        ' Chip 5 lies under none of the three names that the chips load from; chip 9 comes after
        ' it. "red0001_old" holds no chip number.
        Directory.CreateDirectory(Path.Combine(folder, "Bitmap/Map/red"))
        MakeChip(folder, "red/red5", Color.Gray)
        MakeChip(folder, "red0009", Color.Blue)
        MakeChip(folder, "red0001_old", Color.Gray)
        TC.MakeTerrainList()
        ChooseChip("赤地", 9)

        Assert.Equal("赤地(1/1)", Window.labChipType.Text)
        Assert.Equal(Color.White.ToArgb(), Pixel(TerrainBitmapField, 3, 1))
        Assert.Equal(Color.Blue.ToArgb(), Pixel(TerrainBitmapField, 1, 2))
        Assert.Equal(Color.Blue.ToArgb(), CurrentBitmapField.GetPixel(16, 16).ToArgb())
    End Sub

    <Fact> Public Sub DisplaySwitchIsSaved()
        NewMap()
        GridConfig = True
        GridChange()
        Assert.False(Window._mnuDisplayItem_1.Checked)
        GridConfig = True
        Assert.True(ReadIni())
        Assert.False(GridConfig)
    End Sub

    <Fact> Public Sub ScrollBarsMoveTheViewAndFollowIt()
        NewMap()
        SetMapSize(30, 30)
        Window.HScroll_Renamed.Value = 6
        Window.VScroll_Renamed.Value = 4
        Assert.Equal(New Short() {6, 4}, {MapX, MapY})

        SetMapSize(30, 30)
        Assert.Equal(New Integer() {1, 1}, {Window.HScroll_Renamed.Value, Window.VScroll_Renamed.Value})
    End Sub
End Class
