' The phone: launches QuickResize as the phone does and lets a person use it on the console. Each input runs on
' the UI dispatcher, whose queue then runs until it is empty; then the screen is printed.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell

Public Module Phone
    ' With "--token NAME" the app is opened from the picture hub with that picture.
    Public Sub Main(args As String())
        SynchronizationContext.SetSynchronizationContext(New DispatcherSynchronizationContext())
        Dim app As New QuickResize.App()
        Dim address = "/MainPage.xaml" & If(args.Length = 2 AndAlso args(0) = "--token", "?token=" & Uri.EscapeDataString(args(1)), "")
        Dim running = True
        Dim input As Action = Sub() app.RootFrame.Navigate(New Uri(address, UriKind.Relative))
        Do
            app.RootFrame.Dispatcher.BeginInvoke(input)
            ' Unlike the phone's UI thread, whose dispatcher keeps running for the app's whole
            ' life, this run returns as soon as the queue is empty, so each input and all the work
            ' it queued finish before the screen is printed.
            app.RootFrame.Dispatcher.Run()
            If Not running Then Return
            Print(app)
            Dim line = Console.ReadLine()
            If line Is Nothing Then Return
            input = Sub() running = Perform(app.RootFrame, line.Trim().Split(" "c))
        Loop
    End Sub

    ' Carries out one input; False when it closes the app.
    Private Function Perform(frame As PhoneApplicationFrame, words As String()) As Boolean
        Dim page = DirectCast(frame.Content, PhoneApplicationPage)
        Select Case words(0)
            Case "button", "menu"
                Dim items = If(words(0) = "button", page.ApplicationBar.Buttons, page.ApplicationBar.MenuItems)
                Dim item = DirectCast(items(CInt(words(1)) - 1), ApplicationBarMenuItem)
                If item.IsEnabled Then item.PerformClick()
            Case "pick"
                Dim list = Shown(page).OfType(Of ListPicker)().First()
                list.SelectedItem = list.ItemsSource.Cast(Of Object)().ElementAt(CInt(words(1)) - 1)
            Case "slide"
                Shown(page).OfType(Of Slider)().First().Value = CDbl(words(1))
            Case "back"
                If Not frame.CanGoBack Then Return False
                frame.GoBack()
            Case Else
                Console.WriteLine("inputs: button N, menu N, pick N, slide V, back")
        End Select
        Return True
    End Function

    ' The page's visible elements in order, then the application bar.
    Private Sub Print(app As QuickResize.App)
        Dim frame = TryCast(app.RootVisual, PhoneApplicationFrame)
        If frame Is Nothing Then Return
        Dim page = DirectCast(frame.Content, PhoneApplicationPage)
        Console.WriteLine("----")
        For Each element In Shown(page)
            If TypeOf element Is TextBlock Then
                Console.WriteLine(DirectCast(element, TextBlock).Text)
            ElseIf TypeOf element Is Image Then
                Dim picture = TryCast(DirectCast(element, Image).Source, BitmapSource)
                Console.WriteLine(If(picture Is Nothing, "[image]", $"[image {picture.PixelWidth}x{picture.PixelHeight}]"))
            ElseIf TypeOf element Is ListPicker Then
                Dim list = DirectCast(element, ListPicker), n = 0
                Console.WriteLine("[list]")
                For Each item In If(list.ItemsSource, New Object() {})
                    n += 1
                    Console.WriteLine($"{If(item Is list.SelectedItem, "*", " ")} {n}. {item}")
                Next
            ElseIf TypeOf element Is Slider Then
                Console.WriteLine($"[slider {DirectCast(element, Slider).Value}]")
            End If
        Next
        If page.ApplicationBar Is Nothing Then Return
        PrintItems("button", page.ApplicationBar.Buttons)
        PrintItems("menu", page.ApplicationBar.MenuItems)
    End Sub

    Private Sub PrintItems(kind As String, items As IList)
        For n = 1 To items.Count
            Dim item = DirectCast(items(n - 1), ApplicationBarMenuItem)
            Console.WriteLine($"{kind} {n}: {item.Text}{If(item.IsEnabled, "", " (disabled)")}")
        Next
    End Sub

    Private Iterator Function Shown(element As FrameworkElement) As IEnumerable(Of FrameworkElement)
        For Each kid In element.Kids.Where(Function(k) k.Visibility = Visibility.Visible)
            Yield kid
            For Each inner In Shown(kid)
                Yield inner
            Next
        Next
    End Function
End Module
