Imports System.IO

Public Class StartTests
    <Fact> Public Sub StartWritesSettingsAndShowsUntitledMap()
        Dim title As String = ""
        File.Delete(Path.Combine(AppPath, "MapEdit.ini"))
        GridConfig = False : CoodinateConfig = False : NumberConfig = False : LayerNetConfig = False : SelectTypeConfig = False
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        If IsGUILocked Then Exit Sub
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
        GridConfig = False : SelectTypeConfig = False
        Assert.True(ReadIni())
        Assert.True(GridConfig And CoodinateConfig And NumberConfig And LayerNetConfig And SelectTypeConfig)
    End Sub
End Class
