' Stands for the half of About that the phone SDK's build generates from About.xaml.
Partial Public Class About
    Public Sub InitializeComponent()
        System.Windows.Application.LoadComponent(Me, New System.Uri("/QuickResize;component/About.xaml", System.UriKind.Relative))
    End Sub
End Class
