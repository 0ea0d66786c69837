<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers, in order, the message boxes and dialogs that the code under test opens, from a timer
''' that ticks inside their modal loop on the test's thread: a button's text for a message box, a
''' path for a file dialog, a Size for frmMapSize. Texts holds each message box's text.
''' </summary>
Friend Class DialogAnswers
    Implements IDisposable
    Private WithEvents Ticker As New Timer With {.Interval = 50}
    Private ReadOnly Answers As Queue(Of Object)
    Public ReadOnly Texts As New List(Of String)

    Public Sub New(ParamArray answers() As Object)
        Me.Answers = New Queue(Of Object)(answers)
        Ticker.Start()
    End Sub

    Public ReadOnly Property Left As Integer
        Get
            Return Answers.Count
        End Get
    End Property

    Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If Not f.Modal OrElse Answers.Count = 0 Then Continue For
            Dim answer As Object = Answers.Dequeue()
            Dim size As frmMapSize = TryCast(f, frmMapSize)
            If size IsNot Nothing Then
                size.txtWidth.Value = CType(answer, Size).Width
                size.txtHeight.Value = CType(answer, Size).Height
                size.cmdOK.PerformClick()
            ElseIf f.GetType().Name = "MessageBoxForm" Then
                Texts.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                f.Controls.OfType(Of Button)().First(Function(b) b.Text = CStr(answer)).PerformClick()
            Else
                f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = CStr(answer)
                CType(f.AcceptButton, Button).PerformClick()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class

''' <summary>
''' A scenario folder of the test's own: Data\System\terrain.txt and chips of known colours in
''' Bitmap\Map, beside the map files.
''' </summary>
Friend Module Scenario
    Public ReadOnly Property Window As frmMain
        Get
            Return Global.Project1.My.MyProject.Forms.frmMain
        End Get
    End Property

    Public Function MakeFolder(terrain As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "mapedit-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "Data/System"))
        Directory.CreateDirectory(Path.Combine(folder, "Bitmap/Map"))
        File.WriteAllText(Path.Combine(folder, "Data/System/terrain.txt"), terrain, Text.Encoding.GetEncoding(932))
        Return folder
    End Function

    Public Sub MakeChip(folder As String, name As String, colour As Color)
        Using chip As New Bitmap(32, 32)
            Graphics.FromImage(chip).Clear(colour)
            chip.Save(Path.Combine(folder, "Bitmap/Map/" & name & ".bmp"), Imaging.ImageFormat.Bmp)
        End Using
    End Sub

    ''' <summary>
    ''' An untitled 20×20 map of terrain 0 chip 0, as File > New makes it.
    ''' </summary>
    Public Sub NewMap()
        IsChanged = False
        MapPath_old = ""
        If CurrentLayer = LAYER_TOP Then LayerChange()
        NewFileEdit()
    End Sub

    Public Function Pixel(layer As Bitmap, x As Integer, y As Integer) As Integer
        Return layer.GetPixel(32 * (x - 1) + 16, 32 * (y - 1) + 16).ToArgb()
    End Function
End Module

Friend Module TestMaps
    Public Const Terrains As String = "0" & vbCrLf & "赤地, red" & vbCrLf & "陸, 1, 0, 0" & vbCrLf & vbCrLf &
        "20" & vbCrLf & "青地, blue" & vbCrLf & "陸, 1.5, 10, 20" & vbCrLf & "森Lv1=テスト" & vbCrLf & vbCrLf &
        "21" & vbCrLf & "隠し, hidden" & vbCrLf & "陸, 1, 0, 0" & vbCrLf & "エディタ非表示" & vbCrLf

    ''' <summary>
    ''' A map file's text in the 20300 format, from each cell's "type,num" on both layers.
    ''' </summary>
    Public Function MapText(w As Integer, h As Integer, cell As Func(Of Integer, Integer, Integer, String)) As String
        Dim text As New Text.StringBuilder("""MapData""" & vbCrLf & "20300" & vbCrLf & w & "," & h & vbCrLf)
        For layer As Integer = 0 To 1
            If layer = 1 Then text.Append("""Layer""" & vbCrLf)
            For x As Integer = 1 To w
                For y As Integer = 1 To h
                    text.Append(cell(layer, x, y) & vbCrLf)
                Next
            Next
        Next
        Return text.ToString()
    End Function

    ''' <summary>
    ''' A scenario folder with Terrains and their chips: terrain 0 red (chip 1 lime), 20 blue (local
    ''' chip -1 yellow), 21 hidden.
    ''' </summary>
    Public Function MakeScenario() As String
        Dim folder As String = MakeFolder(Terrains)
        MakeChip(folder, "red0000", Color.Red)
        MakeChip(folder, "red0001", Color.Lime)
        MakeChip(folder, "blue0000", Color.Blue)
        MakeChip(folder, "blue-1", Color.Yellow)
        MakeChip(folder, "hidden0000", Color.Gray)
        Return folder
    End Function

    ''' <summary>
    ''' Opens a 20×20 map of MakeScenario's through LoadMapData: base cells 0,0 but (2,3) 20,0; top
    ''' empty but (1,1) 20,-1.
    ''' Gives the map file's path, and leaves the base layer chosen.
    ''' </summary>
    Public Function OpenScenario(Optional name As String = "test.map") As String
        Dim file As String = IO.Path.Combine(MakeScenario(), name)
        IO.File.WriteAllText(file, MapText(20, 20, Function(layer, x, y) If(layer = 0, If(x = 2 And y = 3, "20,0", "0,0"), If(x = 1 And y = 1, "20,-1", "10000,10000"))))
        LoadMapData(file)
        If CurrentLayer = LAYER_TOP Then LayerChange()
        Return file
    End Function
End Module
