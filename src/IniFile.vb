Option Strict Off
Option Explicit On
Module IniFile

	'初期設定ファイル
	Public Const INI_FILE_NAME As String = "MapEdit.ini"

	''' <summary>
	''' Reads MapEdit.ini ("key=value" lines) in the program's folder into IniData and sets the
	''' five display switches from it. False when the file is missing or can't be read.
	''' </summary>
	Public Function ReadIni() As Boolean
		Dim SR As System.IO.StreamReader = Nothing
		Dim buf As String

		On Error GoTo ErrorHandler

		ReadIni = False
		' When the file is missing, the function returns before IniData is cleared, so IniData and
		' the five switches keep the values they already had.
		If Not FileExists(AppPath & "\" & INI_FILE_NAME) Then Exit Function

		' Clearing first means keys left over from an earlier read never survive. A key that
		' appears twice in the file takes its last value, because the indexer assigns over the
		' earlier one.
		IniData.Clear()
		SR = New System.IO.StreamReader(AppPath & "\" & INI_FILE_NAME)
		Do Until SR.EndOfStream
			buf = SR.ReadLine()
			If InStr(buf, "=") > 0 Then
				' The line is split at the first "=", so "a=b=c" stores key "a" with value "b=c".
				' Lines with no "=" are skipped.
				IniData(Trim(Left(buf, InStr(buf, "=") - 1))) = Trim(Mid(buf, InStr(buf, "=") + 1))
			End If
		Loop
		SR.Close()

		' A switch is on only when its text equals CStr(CHECK_ON); any other value turns it off.
		GridConfig = IniData("Grid") = CStr(CHECK_ON)
		CoodinateConfig = IniData("Coodinate") = CStr(CHECK_ON)
		NumberConfig = IniData("Number") = CStr(CHECK_ON)
		LayerNetConfig = IniData("LayerNet") = CStr(CHECK_ON)
		SelectTypeConfig = IniData("SelectType") = CStr(CHECK_ON)
		ReadIni = True
		Exit Function

ErrorHandler:
		' The reader is closed only if the error came after it was opened. Switches assigned
		' before the error keep their new values.
		If SR IsNot Nothing Then SR.Close()
		ReadIni = False
	End Function

	'表示設定を初期設定ファイルに書き出す
	Public Sub SaveIni()
		Dim SW As New System.IO.StreamWriter(AppPath & "\" & INI_FILE_NAME)

		' Writes the same five keys that ReadIni reads, replacing the whole file.
		SW.WriteLine("Grid=" & IIf(GridConfig, CHECK_ON, CHECK_OFF))
		SW.WriteLine("Coodinate=" & IIf(CoodinateConfig, CHECK_ON, CHECK_OFF))
		SW.WriteLine("Number=" & IIf(NumberConfig, CHECK_ON, CHECK_OFF))
		SW.WriteLine("LayerNet=" & IIf(LayerNetConfig, CHECK_ON, CHECK_OFF))
		SW.WriteLine("SelectType=" & IIf(SelectTypeConfig, CHECK_ON, CHECK_OFF))
		SW.Close()
	End Sub

	'ファイルが存在するかどうか（空のパスは False）
	Public Function FileExists(ByVal fname As String) As Boolean
		' AndAlso means File.Exists is never called with an empty name.
		FileExists = fname <> "" AndAlso System.IO.File.Exists(fname)
	End Function
End Module
