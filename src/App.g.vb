' Stands for the half of App that the phone SDK's build generates from App.xaml.
Partial Public Class App
    Public Sub InitializeComponent()
        System.Windows.Application.LoadComponent(Me, New System.Uri("/QuickResize;component/App.xaml", System.UriKind.Relative))
    End Sub
End Class
