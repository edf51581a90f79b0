' Stands in for Microsoft.Phone.Shell: the application bar and the application's lifetime events.
Imports System.Windows.Markup

Namespace Microsoft.Phone.Shell

    Public Interface IApplicationBar
        ReadOnly Property Buttons As IList
        ReadOnly Property MenuItems As IList
    End Interface

    <ContentProperty("Buttons")>
    Public Class ApplicationBar
        Implements IApplicationBar

        Public ReadOnly Property Buttons As IList = New ArrayList() Implements IApplicationBar.Buttons
        Public ReadOnly Property MenuItems As IList = New ArrayList() Implements IApplicationBar.MenuItems
    End Class

    Public Class ApplicationBarMenuItem
        Public Property Text As String
        Public Property IsEnabled As Boolean = True

        Public Event Click As EventHandler

        ' The user taps the item.
        Friend Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' Here an icon button is a kind of menu item, unlike the phone's classes, which share only an
    ''' interface.
    ''' </summary>
    Public Class ApplicationBarIconButton
        Inherits ApplicationBarMenuItem
    End Class

    Public Class LaunchingEventArgs
        Inherits EventArgs
    End Class

    Public Class ActivatedEventArgs
        Inherits EventArgs
    End Class

    Public Class DeactivatedEventArgs
        Inherits EventArgs
    End Class

    Public Class ClosingEventArgs
        Inherits EventArgs
    End Class

End Namespace
