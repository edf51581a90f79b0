' Stands for the half of MainPage that the phone SDK's build generates from MainPage.xaml.
Partial Public Class MainPage
    Friend WithEvents ctlResizePercent As Microsoft.Phone.Controls.ListPicker
    Friend WithEvents ctlResizedFileSize As System.Windows.Controls.StackPanel

    Public Sub InitializeComponent()
        System.Windows.Application.LoadComponent(Me, New System.Uri("/QuickResize;component/MainPage.xaml", System.UriKind.Relative))
        Me.ctlResizePercent = CType(Me.FindName("ctlResizePercent"), Microsoft.Phone.Controls.ListPicker)
        Me.ctlResizedFileSize = CType(Me.FindName("ctlResizedFileSize"), System.Windows.Controls.StackPanel)
    End Sub
End Class
