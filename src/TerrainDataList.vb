Option Strict Off

''' <summary>
''' The terrains of terrain.txt by terrain number (0 to MAX_TERRAIN_DATA_NUM), as the map cells
''' store it. OrderedID gives the numbers in the order in which they were first defined.
''' </summary>
Friend Class TerrainDataList
    Private Class TerrainData
        Public Name As String
        Public Bitmap As String
        Public TerrainClass As String
        Public MoveCost As Short
        Public HitMod As Double
        Public DamageMod As Double
        Public Features As New ArrayList
    End Class

    Private TerrainList(MAX_TERRAIN_DATA_NUM) As TerrainData
    Private OrderList As New ArrayList

    Public Sub Clear()
        ReDim TerrainList(MAX_TERRAIN_DATA_NUM)
        OrderList.Clear()
    End Sub

    Public Function Count() As Short
        Count = OrderList.Count
    End Function

    Public Function OrderedID(ByVal n As Short) As Short
        OrderedID = OrderList.Item(n)
    End Function

    Public Function IsDefined(ByVal ID As Short) As Boolean
        IsDefined = ID >= 0 And ID <= MAX_TERRAIN_DATA_NUM AndAlso TerrainList(ID) IsNot Nothing
    End Function

    Public Function Name(ByVal ID As Short) As String
        Name = TerrainList(ID).Name
    End Function

    Public Function Bitmap(ByVal ID As Short) As String
        Bitmap = TerrainList(ID).Bitmap
    End Function

    Public Function TerrainClass(ByVal ID As Short) As String
        TerrainClass = TerrainList(ID).TerrainClass
    End Function

    ''' <summary>
    ''' Twice the file's cost, so that a cost of 1.5 is held as 3.
    ''' </summary>
    Public Function MoveCost(ByVal ID As Short) As Short
        MoveCost = TerrainList(ID).MoveCost
    End Function

    Public Function HitMod(ByVal ID As Short) As Double
        HitMod = TerrainList(ID).HitMod
    End Function

    Public Function DamageMod(ByVal ID As Short) As Double
        DamageMod = TerrainList(ID).DamageMod
    End Function

    Public Function IsFeatureAvailable(ByVal ID As Short, ByVal fname As String) As Boolean
        For Each fd As FeatureData In TerrainList(ID).Features
            If fd.Name = fname Then Return True
        Next
        Return False
    End Function

    '地形効果を1行にまとめる
    Public Function FeatureAllData(ByVal ID As Short) As String
        FeatureAllData = ""
        For Each fd As FeatureData In TerrainList(ID).Features
            FeatureAllData = FeatureAllData & fd.Name
            If fd.Level <> DEFAULT_LEVEL Then FeatureAllData = FeatureAllData & "Lv" & fd.Level
            FeatureAllData = FeatureAllData & " "
        Next
        FeatureAllData = Trim(FeatureAllData)
    End Function

    ''' <summary>
    ''' Reads one terrain.txt (Shift_JIS). Each entry is its number, "name, bitmap", "type, cost,
    ''' evasion, damage", then one effect a line up to a blank line or the next number. A number
    ''' defined again is replaced and keeps its place in the order. A malformed entry is shown
    ''' with DataErrorMessage, and the rest of the file is not read.
    ''' </summary>
    Public Sub Load(ByVal fname As String)
        Dim SR As New System.IO.StreamReader(fname, System.Text.Encoding.GetEncoding(932))
        Dim line_num As Short = 0
        Dim line_buf As String, err_msg As String = "", namepart As String
        Dim fields() As String
        Dim td As TerrainData = Nothing
        Dim fd As FeatureData
        Dim ID As Short

        line_buf = ReadDataLine(SR, line_num)
        Do Until line_buf Is Nothing
            If line_buf = "" Then
                line_buf = ReadDataLine(SR, line_num)
                Continue Do
            End If

            '1行目：地形番号
            td = New TerrainData
            If Not IsNumeric(line_buf) OrElse CDbl(line_buf) < 0 OrElse CDbl(line_buf) > MAX_TERRAIN_DATA_NUM Then
                err_msg = "地形番号が不正です。" : Exit Do
            End If
            ID = CShort(line_buf)

            '2行目：名称, ビットマップ名
            line_buf = ReadDataLine(SR, line_num)
            fields = Split(line_buf & "", ",")
            If UBound(fields) < 1 OrElse Trim(fields(0)) = "" OrElse Trim(fields(1)) = "" Then
                err_msg = "名称かビットマップ名の指定が抜けています。" : Exit Do
            End If
            td.Name = Trim(fields(0))
            td.Bitmap = Trim(fields(1))

            '3行目：地形タイプ, 移動コスト, 回避修正, ダメージ修正
            line_buf = ReadDataLine(SR, line_num)
            fields = Split(line_buf & "", ",")
            If UBound(fields) < 3 Then
                err_msg = "地形タイプ、移動コスト、回避修正、ダメージ修正の指定が抜けています。" : Exit Do
            End If
            If Not IsNumeric(fields(1)) Or Not IsNumeric(fields(2)) Or Not IsNumeric(fields(3)) Then
                err_msg = "移動コスト、回避修正、ダメージ修正は数値で指定してください。" : Exit Do
            End If
            td.TerrainClass = Trim(fields(0))
            td.MoveCost = CShort(CDbl(fields(1)) * 2)
            td.HitMod = CDbl(fields(2))
            td.DamageMod = CDbl(fields(3))

            '4行目以降：地形効果（"名称Lvレベル=効果"）
            line_buf = ReadDataLine(SR, line_num)
            Do Until line_buf Is Nothing OrElse line_buf = "" OrElse IsNumeric(line_buf)
                fd = New FeatureData
                fd.Level = DEFAULT_LEVEL
                fd.StrData = ""
                namepart = line_buf
                If InStr(line_buf, "=") > 0 Then
                    fd.StrData = Trim(Mid(line_buf, InStr(line_buf, "=") + 1))
                    namepart = Trim(Left(line_buf, InStr(line_buf, "=") - 1))
                End If
                If InStr(namepart, "Lv") > 0 Then
                    If Not IsNumeric(Mid(namepart, InStr(namepart, "Lv") + 2)) Then
                        err_msg = "地形効果のレベルは数値で指定してください。" : Exit Do
                    End If
                    fd.Level = CDbl(Mid(namepart, InStr(namepart, "Lv") + 2))
                    namepart = Trim(Left(namepart, InStr(namepart, "Lv") - 1))
                End If
                fd.Name = namepart
                td.Features.Add(fd)
                line_buf = ReadDataLine(SR, line_num)
            Loop
            If err_msg <> "" Then Exit Do

            If TerrainList(ID) Is Nothing Then OrderList.Add(ID)
            TerrainList(ID) = td
        Loop
        SR.Close()

        If err_msg <> "" Then DataErrorMessage(err_msg, fname, line_num, line_buf & "", td.Name & "")
    End Sub

    ''' <summary>
    ''' The next line without its comments ("#" lines, text from "//" on), joined with the lines
    ''' after it while it ends with "_". Nothing at the end of the file.
    ''' </summary>
    Private Function ReadDataLine(ByVal SR As System.IO.StreamReader, ByRef line_num As Short) As String
        Dim buf As String
        ReadDataLine = Nothing
        Do Until SR.EndOfStream
            buf = Trim(SR.ReadLine())
            line_num = line_num + 1
            If Left(buf, 1) = "#" Or Left(buf, 2) = "//" Then Continue Do
            If InStr(buf, "//") > 0 Then buf = Trim(Left(buf, InStr(buf, "//") - 1))
            If Right(buf, 1) <> "_" Then Return ReadDataLine & buf
            ReadDataLine = ReadDataLine & Left(buf, Len(buf) - 1)
        Loop
    End Function
End Class
