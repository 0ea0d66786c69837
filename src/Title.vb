'起動時のタイトル画面
Friend Class Title
	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub
End Class
