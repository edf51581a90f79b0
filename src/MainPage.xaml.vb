' Loads a photo and hands its stream to the view model, then saves a resized JPEG copy to the
' media library. The photo comes either from a picture token in the navigation query string or
' from the photo chooser. The view model is the page's data context, and the size picker is
' two-way bound to its SelectedPercentage. The page listens to the view model's PropertyChanged to
' keep the application bar's save button and file-size toggle in step. _lastOpenFileName is set
' when a token picture opens and cleared on a chooser pick, and it decides the saved file's name.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell
Imports System.Windows.Media.Imaging
Imports System.Windows.Navigation
Imports Microsoft.Phone.Tasks
Imports Microsoft.Xna.Framework.Media
Imports System.Windows.Resources
Imports System.IO
Imports ExifLib
Imports System.ComponentModel
Imports Microsoft.Phone.Controls.Primitives
Imports GalaSoft.MvvmLight.Messaging
Imports Microsoft.Phone.Reactive

Partial Public Class MainPage
    Inherits PhoneApplicationPage

    ' ViewModel
    Private WithEvents _vm As New QuickResizeViewModel

    ''' <summary>
    ''' Holds the name of a picture opened by token, and Nothing after a chooser pick; Nothing makes
    ''' CreateSaveFileName generate a name.
    ''' </summary>
    Private _lastOpenFileName As String = Nothing

    ' コンストラクタ
    Public Sub New()
        InitializeComponent()

        ' システムの言語に合わせてフォント
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentUICulture.Name)

        ' Set the data context of the page to the viewmodel control
        DataContext = _vm

        ' リサイズ選択を選択済み indexデータソースに双方向バインド
        Dim sourceBind = New Binding("SelectedPercentage")
        ' TwoWay lets a pick in the list update the view model, and view-model changes move the
        ' picker; the source is set explicitly rather than inherited.
        sourceBind.Mode = BindingMode.TwoWay
        sourceBind.Source = _vm
        ctlResizePercent.SetBinding(ListPicker.SelectedItemProperty, sourceBind)

        ' ディスパッチャ
        _vm.Dispatcher = Me.Dispatcher

        ' 文字列設定
        DirectCast(ApplicationBar.Buttons(0), ApplicationBarIconButton).Text = _vm.ChooseTitle
        ' Captions are set by index: Buttons(0) choose, Buttons(1) save, MenuItems(1) about.
        ' Reordering the bar's items breaks these casts.
        DirectCast(ApplicationBar.Buttons(1), ApplicationBarIconButton).Text = _vm.SaveTitle
        DirectCast(ApplicationBar.MenuItems(1), ApplicationBarMenuItem).Text = _vm.AboutTitle

        ' MenuItems(0) is the file-size toggle, whose caption follows its state.
        UpdateIsEnabledResizeFilesize()

    End Sub

    ' 開かれた時
    Protected Overrides Sub OnNavigatedTo(e As System.Windows.Navigation.NavigationEventArgs)
        MyBase.OnNavigatedTo(e)

        ' Query-string key whose value is the token of the picture to open.
        Const TokenKey As String = "token"

        ' Query Stringにキーがある
        If Me.NavigationContext.QueryString.ContainsKey(TokenKey) Then
            ' The library, picture and stream are each released by Using; the name is copied out
            ' first so it survives for saving.
            Using library As Microsoft.Xna.Framework.Media.MediaLibrary = New Microsoft.Xna.Framework.Media.MediaLibrary()
                Using pic = library.GetPictureFromToken(Me.NavigationContext.QueryString(TokenKey))
                    _lastOpenFileName = pic.Name

                    Using s As System.IO.Stream = pic.GetImage()
                        ' 画像のセット
                        _vm.SetPictureFromStream(s)
                    End Using
                End Using
            End Using

            ' Token引数があるときは「画像を選択」はdisable
            DirectCast(ApplicationBar.Buttons(0), ApplicationBarIconButton).IsEnabled = False
        Else
            ' Re-enabled on each navigation without a token, because the page can be revisited.
            DirectCast(ApplicationBar.Buttons(0), ApplicationBarIconButton).IsEnabled = True

        End If

        ' Runs after any picture is set, so the button reflects CanSavePicture for the new state.
        UpdateSaveButtonEnabled()

    End Sub

    ' 「写真を選択」
    Private Sub ChoosePictureApplicationBarIconButton_Click(sender As System.Object, e As System.EventArgs)
        Dim photoChooserTask = New PhotoChooserTask()

        ' The picture is replaced only on OK with a non-null stream; a cancel leaves the current
        ' picture and file name untouched.
        Observable.FromEvent(Of PhotoResult)(photoChooserTask, "Completed").Subscribe(
        Sub(pr)
            If pr.EventArgs.TaskResult = TaskResult.OK AndAlso pr.EventArgs.ChosenPhoto IsNot Nothing Then

                ' Cleared so a chosen photo gets a generated name instead of an earlier token
                ' picture's name.
                _lastOpenFileName = Nothing

                ' 画像のセット
                Using s = pr.EventArgs.ChosenPhoto
                    _vm.SetPictureFromStream(s)
                End Using

            End If
        End Sub)

        ' The subscription is made before Show, so the Completed result is observed.
        photoChooserTask.Show()
    End Sub

    ' ファイルとして保存
    Private Sub SaveApplicationBarIconButton_Click(sender As System.Object, e As System.EventArgs)
        ' Guards against a click arriving while no savable picture is present.
        If Not _vm.CanSavePicture Then
            Return
        End If

        ' Disabled for the duration of the synchronous save to block repeated taps.
        DirectCast(ApplicationBar.Buttons(1), ApplicationBarIconButton).IsEnabled = False

        Using rewriteStream = New MemoryStream()
            ' リサイズした後のイメージの情報を用意
            ' Exif情報のある場合にPhotoで回転が考慮された後のサイズを計算する必要がある
            Dim resizedWb = New WriteableBitmap(_vm.OriginalWidth, _vm.OriginalHeight)

            ' The source is decoded into a bitmap of the original dimensions before scaling.
            Using s = _vm.LoadJpegStream()
                resizedWb.LoadJpeg(s)
            End Using

            ' SaveJpeg scales to the selected size with orientation 0 and the chosen quality; an
            ' 800x600 selection writes an 800x600 file.
            resizedWb.SaveJpeg(rewriteStream, _vm.SelectedPercentage.Width, _vm.SelectedPercentage.Height, 0, _vm.Quality)

            ' The stream is rewound; left at its end, SavePicture would read no data.
            rewriteStream.Position = 0

            ' Media libraryに書き込む
            Using library As MediaLibrary = New MediaLibrary()
                library.SavePicture(CreateSaveFileName(), rewriteStream)
            End Using

        End Using

        ' BeginInvoke queues the message so it shows after this handler returns.
        Dispatcher.BeginInvoke(Sub()
                                   MessageBox.Show(My.Resources.Resources.SavedMessage, My.Resources.Resources.SavedMessageTitle, MessageBoxButton.OK)
                               End Sub)

        ' This re-enables the button unconditionally, not through CanSavePicture.
        DirectCast(ApplicationBar.Buttons(1), ApplicationBarIconButton).IsEnabled = True

    End Sub

    ' セーブするファイル名を生成する
    Private Function CreateSaveFileName() As String
        ' GetFileName drops any directory part, so "dir/IMG.jpg" is saved as "IMG.jpg".
        If _lastOpenFileName IsNot Nothing Then
            Return System.IO.Path.GetFileName(_lastOpenFileName)
        End If

        ' For example, "QuickResize_640x480_" followed by a 14-digit local timestamp and ".jpg".
        Return String.Format("QuickResize_{0}x{1}_{2}.jpg", _vm.SelectedPercentage.Width, _vm.SelectedPercentage.Height, DateTime.Now.ToString("yyyyMMddHHmmss"))
    End Function

    ' Aboutが押された
    Private Sub AboutButton_Click(sender As System.Object, e As System.EventArgs)
        ' AboutPageへ移動
        Me.NavigationService.Navigate(New Uri("/About.xaml", UriKind.Relative))
    End Sub

    ' 「保存する」ボタンの有効の状態をupdate
    Private Sub UpdateSaveButtonEnabled()
        ' Saveボタンは保存できる状態
        DirectCast(ApplicationBar.Buttons(1), ApplicationBarIconButton).IsEnabled = _vm.CanSavePicture
    End Sub

    ' Resize file sizeによる表示更新
    Private Sub UpdateIsEnabledResizeFilesize()
        ' The menu caption names the opposite action, so tapping it flips the state.
        If _vm.IsEnabledResizeFileSize Then
            ctlResizedFileSize.Visibility = Visibility.Visible
            DirectCast(ApplicationBar.MenuItems(0), ApplicationBarMenuItem).Text = My.Resources.Resources.ToDisableResizeFileSize
        Else
            ctlResizedFileSize.Visibility = Visibility.Collapsed
            DirectCast(ApplicationBar.MenuItems(0), ApplicationBarMenuItem).Text = My.Resources.Resources.ToEnableResizeFileSize
        End If
    End Sub

    ''' <summary>
    ''' Only these two property names update the bar; other notifications are ignored.
    ''' </summary>
    Private Sub _vm_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _vm.PropertyChanged
        Select Case e.PropertyName
            Case "SelectedPercentage"
                UpdateSaveButtonEnabled()

            Case "IsEnabledResizeFileSize"
                UpdateIsEnabledResizeFilesize()
        End Select
    End Sub

    Private Sub CalcButton_Click(sender As System.Object, e As System.EventArgs)
        ' Only the flag is flipped; the visible change arrives through _vm_PropertyChanged when
        ' the view model reports IsEnabledResizeFileSize.
        _vm.IsEnabledResizeFileSize = Not _vm.IsEnabledResizeFileSize
    End Sub
End Class
