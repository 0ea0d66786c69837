'起動時のタイトル画面
Friend Class Title
	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	''' <summary>
	''' Mono paints a window only from its message queue, and Main runs no message loop until the
	''' end, so the splash, while it is shown, handles its pending messages here to be seen at once.
	''' </summary>
	Public Overrides Sub Refresh()
		MyBase.Refresh()
		If Visible Then System.Windows.Forms.Application.DoEvents()
	End Sub
End Class
