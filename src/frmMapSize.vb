''' <summary>
''' Width and height of the map, at most 50 each: the 1600-pixel map bitmaps hold 50 cells.
''' </summary>
Friend Class frmMapSize
	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	'表示のたびに現在のサイズから始める
	Private Sub frmMapSize_VisibleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.VisibleChanged
		If Not Visible Then Exit Sub
		txtWidth.Value = MapWidth
		txtHeight.Value = MapHeight
	End Sub

	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		SetMapSize(txtWidth.Value, txtHeight.Value)
		Me.Close()
	End Sub
End Class
