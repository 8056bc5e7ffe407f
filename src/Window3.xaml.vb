' Closes on a Button1 click and, once loaded, centres itself in the desktop work area from its own
' Width and Height.
Partial Public Class Window3

	Private Sub Button1_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button1.Click
		Me.Close()
	End Sub

	Private Sub Window1_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Window1.Loaded
		Dim screenHeight = SystemParameters.WorkArea.Height
		Dim screenWidth = SystemParameters.WorkArea.Width
		' For example, a 1040-high work area and a 300-high window give a Top of 370.
		Me.Top = (screenHeight - Me.Height) / 2
		Me.Left = (screenWidth - Me.Width) / 2
	End Sub

End Class
