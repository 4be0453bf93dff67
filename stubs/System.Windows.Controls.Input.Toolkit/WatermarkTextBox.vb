' Stand-in for the assembly System.Windows.Controls.Input.Toolkit (WPF Toolkit), which no registry
' serves: the text box that MainWindow.xaml styles.

Public Class WatermarkTextBox
    Inherits TextBox
End Class
