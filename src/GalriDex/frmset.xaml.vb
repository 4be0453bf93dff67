' Binds Layout to the shared setInfo object, so edits go straight into it. Save writes the
' settings through SetRegInfo and then closes with DialogResult True; if that fails, it shows the
' error message and stays open.
Partial Class frmSet
    Public reValue As Boolean = False
    Private Sub frmSet_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

    End Sub


    Sub New()


        InitializeComponent()
        Layout.DataContext = GalriDex.Core.modstd.setInfo
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnSave.Click
        Try
            Core.modstd.setInfo.SetRegInfo()
            DialogResult = True
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
