''' <summary>
''' Supplies mouse button numbers, a key test used to limit WPF text entry to numeric input, and
''' helper routines that take a WPF UserControl with a tube layout category. IsKeyDecimal depends on
''' the decimal separator of the current UI culture.
''' </summary>
Module UpgradeSupport

	Friend vbLeftButton As Short = 1
	Friend vbRightButton As Short = 2

	Friend Function IsKeyDecimal(ByVal key As System.Windows.Input.Key) As Boolean
		' And binds tighter than Or, so each digit range pairs its own bounds, and each separator
		' key pairs with its culture test. Under a culture that uses a comma as the separator,
		' OemPeriod returns False and OemComma returns True.
		Return key >= System.Windows.Input.Key.D0 And key <= System.Windows.Input.Key.D9 _
			   Or key >= System.Windows.Input.Key.NumPad0 And key <= System.Windows.Input.Key.NumPad9 _
			   Or key = System.Windows.Input.Key.Decimal _
			   Or key = System.Windows.Input.Key.Back _
			   Or key = System.Windows.Input.Key.Delete _
			   Or key = System.Windows.Input.Key.NumLock _
			   Or key = System.Windows.Input.Key.OemPeriod And System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator = "." _
			   Or key = System.Windows.Input.Key.OemComma And System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator = ","
	End Function

	Friend Function IsInputDecimal(ByVal input As String) As Object
		Return True
	End Function

	Friend Sub HighlightSpreadsheetColumn(ByVal setPlanParent As System.Windows.Controls.UserControl, ByVal category As STDrawings.TubeLayoutCategory, ByVal col As Integer)
	End Sub

	Friend Sub LoadACategory(ByVal setPlan As System.Windows.Controls.UserControl, ByVal category As STDrawings.TubeLayoutCategory, ByVal lLeft As Double, ByVal tTop As Double)
	End Sub


End Module
