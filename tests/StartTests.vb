''' <summary>
''' Starts the editor through Main with no settings file and checks the first window and the
''' settings Main writes. It then opens a new map and a map file in a scenario folder and checks the
''' chips drawn, the terrain list and the terrain labels. Both classes work on the same global
''' editor state and the shared frmMain.
''' </summary>
Public Class StartTests
    <Fact> Public Sub StartWritesSettingsAndShowsUntitledMap()
        Dim title As String = ""
        File.Delete(Path.Combine(AppPath, "MapEdit.ini"))
        ' Every display flag starts off, so the later ReadIni can only turn them on from what Main
        ' wrote.
        GridConfig = False : CoodinateConfig = False : NumberConfig = False : LayerNetConfig = False : SelectTypeConfig = False
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' The timer ticks inside Main's message loop. It waits
                                        ' until the GUI is unlocked and the window is shown,
                                        ' records the title, then closes the window so Main
                                        ' returns.
                                        If IsGUILocked Or Not Window.Visible Then Exit Sub
                                        title = Window.Text
                                        Window.Close()
                                    End Sub
            closer.Start()
            MapEdit.Main()
        End Using

        Assert.Equal("ＭapＥditorＬayerＴype 無題 (20×20) レイヤ情報付き形式", title)
        Assert.Equal(20, MapWidth)
        Assert.Equal(0, MapData(LAYER_BASE, 20, 20, TERRAIN_TYPE))
        Assert.Equal(NO_FILE, MapData(LAYER_TOP, 20, 20, TERRAIN_NUM))
        ' These two are cleared again so that the check after ReadIni proves they came from the
        ' file.
        GridConfig = False : SelectTypeConfig = False
        Assert.True(ReadIni())
        Assert.True(GridConfig And CoodinateConfig And NumberConfig And LayerNetConfig And SelectTypeConfig)
    End Sub
End Class

Public Class ScenarioStartTests
    <Fact> Public Sub StartOnAScenarioFolderDrawsItsChipsAndLabels()
        ' An untitled map takes the folder of the last map opened or saved.
        IsChanged = False
        ' With the scenario as the last folder, the new map draws that scenario's chips.
        MapPath_old = MakeScenario()
        NewFileEdit()

        Assert.Equal(Color.Red.ToArgb(), Pixel(MapBitmapField_Base, 20, 20))
        Assert.Equal(Color.Lime.ToArgb(), Pixel(TerrainBitmapField, 2, 1))
        Assert.Equal(Color.Red.ToArgb(), CurrentBitmapField.GetPixel(16, 16).ToArgb())
        Assert.Equal("赤地(1/1) red ｺｽﾄ:1", Window.labChipType.Text & " " & Window.labChipBitmap.Text & " " & Window.labTerrainCost.Text)
        Dim items As String() = Window.cboTerrainList.Items.Cast(Of String).ToArray()
        Assert.Contains("青地(ローカル)", items)
        ' The terrain marked エディタ非表示 is left out of the list.
        Assert.DoesNotContain("隠し", items)

        ' Choosing a terrain in the list shows its first page and its data.
        Window.cboTerrainList.SelectedIndex = Array.IndexOf(items, "青地(ローカル)")
        Assert.Equal(Color.Yellow.ToArgb(), Pixel(TerrainBitmapField, 1, 1))
        ' The labels show the file's own numbers, 1.5, 10 and 20, although MoveCost keeps the cost
        ' doubled.
        Assert.Equal("ｺｽﾄ:1.5 回避:10% 防御:20% 森Lv1", Window.labTerrainCost.Text & " " & Window.labTerrainEva.Text & " " & Window.labTerrainDamage.Text & " " & Window.labTerrainAb.Text)
    End Sub

    <Fact> Public Sub MapFileOpensWithItsChipsOnBothLayers()
        OpenScenario()

        Assert.Equal(Color.Red.ToArgb(), Pixel(MapBitmapField_Base, 1, 1))
        Assert.Equal(Color.Blue.ToArgb(), Pixel(MapBitmapField_Base, 2, 3))
        Assert.Equal(Color.Yellow.ToArgb(), Pixel(MapBitmapField_Top, 1, 1))
        Assert.Equal("3", MapFileVer)
        ' The top layer counts as edited because cell (1,1) holds chip -1.
        Assert.True(IsTopEdited)
        ' Cell (1,1) holds the list's first terrain.
        Assert.Equal(0, Window.cboTerrainList.SelectedIndex)
        Assert.StartsWith("ＭapＥditorＬayerＴype test.map (20×20)", Window.Text)
    End Sub
End Class
