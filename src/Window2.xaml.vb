Option Strict On
Partial Public Class Window2
    Private Sub window2_closed(ByVal sender As Object, ByVal e As RoutedEventArgs)
        MessageBox.Show("asdf")
    End Sub
    ''' <summary>
    ''' Centres the window in the screen's work area once it has loaded, using its current Width and
    ''' Height.
    ''' </summary>
    Private Sub Window1_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Window1.Loaded
        Dim screenHeight = SystemParameters.WorkArea.Height
        Dim screenWidth = SystemParameters.WorkArea.Width
        ' Work area excludes the taskbar; height 1040 and window 300 give Top 370.
        Me.Top = (screenHeight - Me.Height) / 2
        ' Horizontal offset halves the spare width the same way, so work width 1920 and window 400
        ' give Left 760.
        Me.Left = (screenWidth - Me.Width) / 2
    End Sub

End Class
