' Stands in for Microsoft.Phone.Controls: the frame with its back stack, the page, and the toolkit's ListPicker.
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Navigation
Imports Microsoft.Phone.Shell

Namespace Microsoft.Phone.Controls

    Public Class PhoneApplicationFrame
        Inherits FrameworkElement

        Private ReadOnly _pages As New List(Of PhoneApplicationPage)

        Public Event Navigated As EventHandler(Of NavigationEventArgs)
        Public Event NavigationFailed As EventHandler(Of NavigationFailedEventArgs)

        ' The page shown.
        Public ReadOnly Property Content As Object
            Get
                Return _pages.LastOrDefault()
            End Get
        End Property

        Public ReadOnly Property CanGoBack As Boolean
            Get
                Return _pages.Count > 1
            End Get
        End Property

        ' Makes the page that the view's x:Class names and hands it the query string; an address with no
        ' view raises NavigationFailed and leaves the frame as it was.
        Public Function Navigate(source As Uri) As Boolean
            ' Navigation here finishes before Navigate returns: the page is made, its
            ' OnNavigatedTo runs and Navigated is raised at once, whereas Silverlight's frame
            ' navigates asynchronously.
            Dim assembly = Application.Current.GetType().Assembly
            Dim view = XamlLoader.Read(assembly, source)
            If view Is Nothing Then
                RaiseEvent NavigationFailed(Me, New NavigationFailedEventArgs(source, New ArgumentException("No page at " & source.OriginalString)))
                Return False
            End If
            Dim page = DirectCast(Activator.CreateInstance(assembly.GetType(view.Attribute(XamlLoader.XamlNamespace + "Class").Value)), PhoneApplicationPage)
            Dim query = source.OriginalString.Split("?"c).Skip(1).SelectMany(Function(q) q.Split("&"c)).Select(Function(pair) pair.Split("="c))
            page.NavigationContext = New NavigationContext(query.ToDictionary(Function(pair) Uri.UnescapeDataString(pair(0)), Function(pair) Uri.UnescapeDataString(pair(1))))
            page.NavigationService = New NavigationService(Me)
            page.Source = source
            _pages.Add(page)
            Show(page)
            Return True
        End Function

        ' Returns to the same earlier page.
        Public Sub GoBack()
            _pages.RemoveAt(_pages.Count - 1)
            Show(_pages.Last())
        End Sub

        ''' <summary>
        ''' Only the page being shown is told, through OnNavigatedTo; the phone's page class also
        ''' has OnNavigatedFrom and OnNavigatingFrom, which this stub neither declares nor calls.
        ''' </summary>
        Private Sub Show(page As PhoneApplicationPage)
            Dim e As New NavigationEventArgs(page, page.Source)
            page.NavigatedTo(e)
            RaiseEvent Navigated(Me, e)
        End Sub
    End Class

    <ContentProperty("Content")>
    Public Class PhoneApplicationPage
        Inherits FrameworkElement

        Friend Source As Uri

        Public Property ApplicationBar As IApplicationBar
        Public Property Content As UIElement
        Public Property NavigationContext As NavigationContext
        Public Property NavigationService As NavigationService

        ' What a page does when it is shown: nothing more than its own override does.
        Protected Overridable Sub OnNavigatedTo(e As NavigationEventArgs)
        End Sub

        Friend Sub NavigatedTo(e As NavigationEventArgs)
            OnNavigatedTo(e)
        End Sub
    End Class

    Public Class ListPicker
        Inherits FrameworkElement

        Public Shared ReadOnly ItemsSourceProperty As New DependencyProperty(GetType(IEnumerable))
        Public Shared ReadOnly SelectedItemProperty As New DependencyProperty(GetType(Object))

        Public Property ItemsSource As IEnumerable
            Get
                Return CType(GetValue(ItemsSourceProperty), IEnumerable)
            End Get
            Set(value As IEnumerable)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Setting the selection raises no SelectionChanged event, and there is no SelectedIndex,
        ''' unlike the toolkit's ListPicker.
        ''' </summary>
        Public Property SelectedItem As Object
            Get
                Return GetValue(SelectedItemProperty)
            End Get
            Set(value As Object)
                SetValue(SelectedItemProperty, value)
            End Set
        End Property
    End Class

End Namespace
