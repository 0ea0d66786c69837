' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which is not
' to be had here: only the two members that the program calls, handing on to the VB run-time.
Option Strict Off

Namespace Global.Microsoft.VisualBasic.Compatibility
    Friend NotInheritable Class VB6
        ''' <summary>
        ''' The VB run-time's Format: "0000" pads, "" gives the plain number. Example: -3 gives "-0003" and "-3".
        ''' </summary>
        Public Shared Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function

        ''' <summary>
        ''' The text of a combo box's item.
        ''' </summary>
        Public Shared Function GetItemString(ByVal Combo As System.Windows.Forms.ComboBox, ByVal Index As Integer) As String
            Return Combo.GetItemText(Combo.Items(Index))
        End Function
    End Class
End Namespace
