''' <summary>
''' Reads terrain definition files into a TerrainDataList and checks what it keeps. That covers
''' comments, lines continued with "_", feature lists, later files overriding earlier ones, and how
''' a malformed entry is reported. Each test loads one or two files made by MakeFolder.
''' </summary>
Public Class TerrainDataListTests
    <Fact> Public Sub LoadReadsEntriesCommentsContinuedLinesAndEffects()
        Dim list As New TerrainDataList
        ' The input has a "#" comment line, a name continued onto the next line with "_", and a
        ' trailing "//" comment.
        list.Load(Path.Combine(MakeFolder("# 地形" & vbCrLf & "10" & vbCrLf & "草原, _" & vbCrLf & "grass // 草地" & vbCrLf & "陸, 1.5, 10, -5" & vbCrLf &
            "回復Lv2=HPが回復する" & vbCrLf & "エディタ非表示" & vbCrLf & vbCrLf & "11" & vbCrLf & "海, sea" & vbCrLf & "水, 2, 0, 20" & vbCrLf), "Data/System/terrain.txt"))

        Assert.Equal(2, list.Count)
        Assert.Equal(New Short() {10, 11}, {list.OrderedID(0), list.OrderedID(1)})
        Assert.Equal("草原 grass 陸", list.Name(10) & " " & list.Bitmap(10) & " " & list.TerrainClass(10))
        ' The move cost is kept doubled: 1.5 becomes 3.
        Assert.Equal(New Double() {3, 10, -5}, {list.MoveCost(10), list.HitMod(10), list.DamageMod(10)})
        ' Features are joined with a space, and the text after "=" is dropped.
        Assert.Equal("回復Lv2 エディタ非表示", list.FeatureAllData(10))
        Assert.True(list.IsFeatureAvailable(10, "エディタ非表示"))
        Assert.False(list.IsFeatureAvailable(11, "エディタ非表示"))
        Assert.True(list.IsDefined(11))
        Assert.False(list.IsDefined(12))
    End Sub

    <Fact> Public Sub LaterFileReplacesANumberInItsPlace()
        Dim list As New TerrainDataList
        list.Load(Path.Combine(MakeFolder("10" & vbCrLf & "草原, grass" & vbCrLf & "陸, 1, 0, 0" & vbCrLf & "11" & vbCrLf & "海, sea" & vbCrLf & "水, 2, 0, 0"), "Data/System/terrain.txt"))
        ' The second file appends 12 but replaces 10 in its old place. The order stays 10, 11, 12,
        ' and the new cost of 3 is kept as 6.
        list.Load(Path.Combine(MakeFolder("12" & vbCrLf & "砂漠, sand" & vbCrLf & "陸, 2, 0, 0" & vbCrLf & "10" & vbCrLf & "湿原, marsh" & vbCrLf & "陸, 3, 0, 0"), "Data/System/terrain.txt"))

        Assert.Equal(New Short() {10, 11, 12}, {list.OrderedID(0), list.OrderedID(1), list.OrderedID(2)})
        Assert.Equal("湿原", list.Name(10))
        Assert.Equal(6, list.MoveCost(10))
    End Sub

    <Fact> Public Sub MalformedEntryIsReportedAndEndsTheFile()
        Dim list As New TerrainDataList
        Using answers As New DialogAnswers("OK", "OK")
            list.Load(Path.Combine(MakeFolder("10" & vbCrLf & "草原, grass" & vbCrLf & "陸, 1, 0, 0" & vbCrLf & vbCrLf & "11" & vbCrLf & "海, sea" & vbCrLf & "水, x, 0, 0" & vbCrLf & vbCrLf & "12" & vbCrLf & "砂漠, sand" & vbCrLf & "陸, 2, 0, 0"), "Data/System/terrain.txt"))
            list.Load(Path.Combine(MakeFolder("3000" & vbCrLf & "砂漠, sand" & vbCrLf & "陸, 2, 0, 0"), "Data/System/terrain.txt"))

            Assert.Equal(2, answers.Texts.Count)
            Assert.Contains("7行目", answers.Texts(0))
            Assert.Contains("海のデータが不正です。", answers.Texts(0))
            Assert.EndsWith("水, x, 0, 0", answers.Texts(0))
            Assert.Contains("1行目", answers.Texts(1))
        End Using
        ' Only 10 remains after both loads. The second file, stopped at its first line, adds
        ' nothing.
        Assert.Equal(1, list.Count)
        Assert.False(list.IsDefined(12))
    End Sub
End Class
