Imports System.IO
Imports System.Windows

''' <summary>
''' 选择皮肤：列出 SkinThemes 下的皮肤文件夹，选中即保存并应用。
''' </summary>
Public Class SkinSelect
    Public Sub New()
        InitializeComponent()
        ' Each subfolder name under SkinThemes is one skin; GetDirectories throws if that folder
        ' does not exist.
        lbSkins.ItemsSource = Directory.GetDirectories(modstd.SkinThemesPath).Select(Function(d) Path.GetFileName(d)).ToList()
        lbSkins.SelectedItem = setInfo.UseSkin
    End Sub

    Private Sub lbSkins_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        Dim skin As String = CStr(lbSkins.SelectedItem)
        ' Choosing the skin already in use, as the constructor's selection does, saves and
        ' reapplies nothing.
        If skin Is Nothing OrElse skin = setInfo.UseSkin Then Exit Sub
        setInfo.UseSkin = skin
        setInfo.SetRegInfo()
        ' ApplySkin reports problems as text; an empty string means nothing to show.
        Dim msg As String = CType(Application.Current, Application).ApplySkin()
        If msg <> "" Then MessageBox.Show(msg)
    End Sub
End Class
