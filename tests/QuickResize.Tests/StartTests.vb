Imports System.Windows.Navigation
Imports Xunit

''' <summary>
''' Checks the empty start screen, the about page with back, and a failed navigation that leaves the
''' frame's page in place.
''' </summary>
Public Class StartTests
    Inherits PhoneTest

    <Fact>
    Public Sub StartShowsTheMainPage()
        ' With no input, the last screen is the start screen, with an empty image and list.
        Dim screen = RunPhone({}).Last()
        Assert.Equal({"QuickResize", "[image]", "[list]", "品質", "[slider 70]",
                      "button 1: 選択", "button 2: 保存 (disabled)",
                      "menu 1: 写真の保存サイズを予測する機能が無効です。有効にしますか？", "menu 2: このサイトについて"}, screen)
    End Sub

    <Fact>
    Public Sub AboutOpensAndBackReturnsThenCloses()
        ' The second back closes the app, so the last menu 2 is never read and only three screens
        ' print.
        Dim screens = RunPhone({"menu 2", "back", "back", "menu 2"})
        Assert.Equal({"QuickResize", "選択", "保存", "品質", "保存サイズ", "このサイトについて"}, screens(1))
        Assert.Equal(screens(0), screens(2))
        Assert.Equal(3, screens.Count)
    End Sub

    <Fact>
    Public Sub NavigationToAMissingPageFailsAndStays()
        Dim app As New App()
        app.RootFrame.Navigate(New Uri("/MainPage.xaml", UriKind.Relative))
        Dim page = app.RootFrame.Content
        Dim failed As NavigationFailedEventArgs = Nothing
        ' The handler is added after the first navigation, so only the failed one is recorded.
        AddHandler app.RootFrame.NavigationFailed, Sub(sender, e) failed = e

        Assert.False(app.RootFrame.Navigate(New Uri("/Missing.xaml", UriKind.Relative)))
        Assert.Equal("/Missing.xaml", failed.Uri.OriginalString)
        Assert.Same(page, app.RootFrame.Content)
        Assert.Same(app.RootFrame, app.RootVisual)
    End Sub
End Class
