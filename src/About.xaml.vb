Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Tasks
Imports Microsoft.Xna.Framework.Media
Imports System.Windows.Resources
Imports ExifLib

Partial Public Class About
    Inherits PhoneApplicationPage

    ''' <summary>
    ''' A new AboutViewModel per page instance; it only exposes read-only title strings.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' Set the data context of the page to the view model
        DataContext = New AboutViewModel()
    End Sub

End Class
