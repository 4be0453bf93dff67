' Shows the running assembly's version number in tbV when the window loads, and closes the window
' from the close button.
Partial Class frmAbout
    Private Sub frmAbout_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        tbV.Text = Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString     '获取版本号
    End Sub

    Private Sub BtnClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Close()
    End Sub

End Class
