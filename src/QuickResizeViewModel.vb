' Keeps a user-chosen JPEG, shows a preview re-encoded at a chosen scale and quality, and can
' estimate the encoded size of that result. SetPictureFromStream copies the source bytes into
' isolated storage and reads the dimensions from Exif data. It then builds the original and
' preview bitmaps and the five scale choices, restores saved settings and re-renders. Changing
' SelectedPercentage, Quality or IsEnabledResizeFileSize re-renders or re-estimates and writes
' application settings, except while _sourceStreamChanging is set. Estimation is queued on the
' assigned Dispatcher and re-reads the stored copy under _syncRoot, so Dispatcher must be set
' before estimation can run with a selection.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.IO.IsolatedStorage
Imports System.IO
Imports System.Windows.Media.Imaging
Imports GalaSoft.MvvmLight



''' <summary>
''' メインビューのViewModel
''' </summary>
Public Class QuickResizeViewModel
    Inherits ViewModelBase
    ''' <summary>
    ''' Name of the copy of the current source JPEG inside the application's isolated store; the
    ''' constructor deletes any copy left from an earlier run.
    ''' </summary>
    Private Const FileName = "/temp.jpg" 'オリジナルファイル名

    'IsolatedStorageを制御するための領域
    'これが無いと例外が発生する
    Private ReadOnly _syncRoot As New Object
    ''' <summary>
    ''' Shared, so every instance reads and writes the same file through this store, while each
    ''' instance has its own _syncRoot.
    ''' </summary>
    Private Shared ReadOnly _isoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication

    'Viewがロード、アンロード中を表す状態
    Private _isLoading As Boolean = False

    ''' <summary>
    ''' LoadSetting writes this field directly, so restoring a selection neither re-renders nor
    ''' saves settings.
    ''' </summary>
    Private _selectedPercentage As ResizePercentage

    'リサイズサイズの素リスト
    Private _percentageSource As ObservableCollection(Of ResizePercentage)

    Private _originalWidth As Integer
    Private _originalHeight As Integer

    'ソースとなるストリームを更新中かどうかを示し、LoadSetting()メソッドで復元を行うかどうかの判断を行うフラグ
    'True更新中はLoadSettingメソッドによる復元は行わない
    Private _sourceStreamChanging As Boolean = False
    Private _originalPicture As WriteableBitmap
    Private _resizedPicture As WriteableBitmap

    Private _isEnabledResizeFileSize As Boolean

    '画像ファイルサイズを算出をデリゲートするDispatcher
    Private _Dispatcher As System.Windows.Threading.Dispatcher

    ''' <summary>JPEG品質</summary>
    Private _quality As Integer = 70 'ユーザ定義の品質(デフォルト値70)

    ''' <summary>データサイズ</summary>
    Private _imageFileSize As String = "0"

    ''' <summary>
    ''' Holds the keys "Percentage", "Quality" and "IsEnabledResizeFileSize", written by SaveSetting
    ''' and read back by LoadSetting.
    ''' </summary>
    Private ReadOnly _appSettings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings

    ''' <summary>JPEGストリームを保存する</summary>
    Private Sub SaveJpegFile(s As Stream)
        ' Prevents the estimate from reading the file while it is deleted and rewritten.
        SyncLock _syncRoot
            'デフォルトファイル上書き確認メッセージは行わせないため、先にファイルを消す
            If HasFile() Then _isoStore.DeleteFile(FileName)

            'ストリームの先頭から再開
            s.Position = 0
            Using stream As IsolatedStorageFileStream = _isoStore.CreateFile(FileName)
                ' Copies from position 0 to the end, leaving s at its end, which is why
                ' SetPictureFromStream rewinds it afterwards.
                s.CopyTo(stream)
            End Using
        End SyncLock
    End Sub
    ''' <summary>JPEGストリームをロードする</summary>
    ''' <returns>I/Oストリーム</returns>
    ''' <remarks>ファイルが存在しない場合は、nullを返す</remarks>
    Public Function LoadJpegStream() As Stream
        ' The whole file is copied into memory, so the isolated-storage handle is closed before
        ' returning and the caller owns the returned MemoryStream.
        SyncLock _syncRoot
            'ファイルが存在しない場合は、nullを返す
            If Not HasFile() Then Return Nothing

            Dim stream = New IO.MemoryStream

            Using isostream As IsolatedStorageFileStream = _isoStore.OpenFile(FileName, FileMode.Open)
                isostream.CopyTo(stream)
            End Using
            ' Rewinds after the copy so the caller reads the JPEG from its first byte.
            stream.Position = 0


            Return stream
        End SyncLock
    End Function
    ''' <summary>JPEGファイルが存在するか確認する</summary>
    ''' <returns>存在すればtrue</returns>
    Private Function HasFile() As Boolean
        SyncLock _syncRoot
            Return _isoStore.FileExists(FileName)
        End SyncLock
    End Function

    ''' <summary>
    ''' PercentageSource is still Nothing here, so LoadSetting restores only Quality and the
    ''' estimate flag; because _sourceStreamChanging is False, the flag's setter also writes the
    ''' settings back.
    ''' </summary>
    Public Sub New()
        'オリジナルデータとして保存されているファイルを消す
        If HasFile() Then _isoStore.DeleteFile(FileName)

        '各設定を復元する
        LoadSetting()
    End Sub

#Region "ローカライズプロパティ"
    Public ReadOnly Property ApplicationTitle() As String
        Get
            Return "QuickResize"
        End Get
    End Property
    Public ReadOnly Property QualityTitle() As String
        Get
            Return My.Resources.Resources.Quality
        End Get
    End Property
    Public ReadOnly Property ResizedFileSizeTitle() As String
        Get
            Return My.Resources.Resources.ResizedFileSize
        End Get
    End Property

    Public ReadOnly Property ChooseTitle() As String
        Get
            Return My.Resources.Resources.Choose
        End Get
    End Property
    Public ReadOnly Property SaveTitle() As String
        Get
            Return My.Resources.Resources.Save
        End Get
    End Property
    Public ReadOnly Property AboutTitle() As String
        Get
            Return My.Resources.Resources.About
        End Get
    End Property

    Public ReadOnly Property CalculatingTitle() As String
        Get
            Return My.Resources.Resources.Calculating
        End Get
    End Property
    Public ReadOnly Property NotCalculateTitle() As String
        Get
            Return My.Resources.Resources.NotCalculating
        End Get
    End Property
#End Region

#Region "サイズ関連"
    ''' <summary>
    ''' 選択中のリサイズサイズ
    ''' </summary>
    Public Property SelectedPercentage As ResizePercentage
        Get
            Return Me._selectedPercentage
        End Get
        Set(ByVal value As ResizePercentage)
            ' Store, re-render (which also re-estimates the size), then persist and notify, so the
            ' saved value and the view match the new preview.
            Me._selectedPercentage = value
            'リサイズ画像を構成しなおす
            ChangeResizedPicture()
            SaveSetting()
            RaisePropertyChanged("SelectedPercentage")
        End Set
    End Property

    Public Property PercentageSource() As ObservableCollection(Of ResizePercentage)
        Get
            Return _percentageSource
        End Get
        Set(value As ObservableCollection(Of ResizePercentage))
            _percentageSource = value
            RaisePropertyChanged("PercentageSource")
        End Set
    End Property

    ''' <summary>
    ''' リサイズ幅を作成
    ''' </summary>
    Private Sub SetResizePercentList(width As Integer, height As Integer)

        ' Five fixed factors, each entry deriving its pixel size from the original; for example
        ' 1000x800 at 0.75 gives 750x600.
        Dim percentageList = New ObservableCollection(Of ResizePercentage)()

        percentageList.Add(New ResizePercentage(width, height, 1)) '100%
        percentageList.Add(New ResizePercentage(width, height, 0.75)) '4:3
        percentageList.Add(New ResizePercentage(width, height, 0.5)) '2:1
        percentageList.Add(New ResizePercentage(width, height, 0.25)) '4:1
        percentageList.Add(New ResizePercentage(width, height, 0.125)) '8:1

        ' Assigned through the property so the view is notified; the new list holds new objects,
        ' so LoadSetting must pick the selection again from it.
        PercentageSource = percentageList
    End Sub

    Public Property OriginalWidth() As Integer
        Get
            Return _originalWidth
        End Get
        Set(value As Integer)
            _originalWidth = value
            RaisePropertyChanged("OriginalWidth")
        End Set
    End Property

    Public Property OriginalHeight() As Integer
        Get
            Return _originalHeight
        End Get
        Set(value As Integer)
            _originalHeight = value
            RaisePropertyChanged("OriginalHeight")
        End Set
    End Property

#End Region


    ''' <summary>
    ''' 対象となるjpegのストリームをセット
    ''' </summary>
    Public Sub SetPictureFromStream(s As Stream)
        'ストリームセット中は、LoadSetting関数によるリサイズサイズの初期化を行わない
        _sourceStreamChanging = True

        '次へ渡すためセットされた情報を保存し後から呼びだすことにする
        '(2012/02/15確認: 最初にセットしたストリームは、後からセットしたストリーム終了時に
        '終了してしまっている。WriteableBitmapにセットする時にシーク位置が最後にいってしまっているから?)
        SaveJpegFile(s)

        'シークを先頭に戻す
        s.Seek(0, SeekOrigin.Begin)
        ' Height and width come from the Exif data, not from the decoded bitmap, and they size the
        ' percentage list below.
        Dim info = ExifLib.ExifReader.ReadJpeg(s, "xxxx.jpg")
        OriginalHeight = info.Height
        OriginalWidth = info.Width

        'ExifLibが読み進めたので、シークを先頭に戻す
        s.Seek(0, SeekOrigin.Begin)
        Dim bitmapImage = New BitmapImage
        bitmapImage.SetSource(s)

        bitmapImage.CreateOptions = BitmapCreateOptions.BackgroundCreation
        ' The OriginalPicture setter calls ChangeResizedPicture; on the first load ResizedPicture
        ' is still Nothing, so that call returns at once and the real render happens after the
        ' settings are restored.
        OriginalPicture = New WriteableBitmap(bitmapImage)
        ' Giving ResizedPicture a value here lets ChangeResizedPicture's Nothing guard pass from
        ' now on.
        ResizedPicture = New WriteableBitmap(bitmapImage)

        'サイズリスト作成
        SetResizePercentList(OriginalWidth, OriginalHeight)

        '設定があればロードする
        LoadSetting()

        'セットされたストリームに対して処理をする
        ChangeResizedPicture()

        ' From here on, changes made by the user are saved to settings again.
        _sourceStreamChanging = False

    End Sub

    ''' <summary>
    ''' オリジナル写真として、与えられたストリームのjpegから作成
    ''' </summary>
    Public Property OriginalPicture() As WriteableBitmap
        Get
            Return _originalPicture
        End Get
        Set(ByVal value As WriteableBitmap)
            _originalPicture = value

            'リサイズ画像を構成しなおす
            ChangeResizedPicture()

            RaisePropertyChanged("OriginalPicture")
        End Set
    End Property

    ''' <summary>
    ''' リサイズした画像
    ''' </summary>
    Public Property ResizedPicture() As WriteableBitmap
        Get
            Return _resizedPicture
        End Get
        Set(ByVal value As WriteableBitmap)
            _resizedPicture = value
            RaisePropertyChanged("ResizedPicture")
        End Set
    End Property

    ''' <summary>
    ''' ファイルサイズの予測をするかどうか
    ''' </summary>
    Public Property IsEnabledResizeFileSize() As Boolean
        Get
            Return _isEnabledResizeFileSize
        End Get
        Set(ByVal value As Boolean)
            ' Notify, then estimate, then save; when LoadSetting sets this during a source change,
            ' the save is skipped by _sourceStreamChanging.
            _isEnabledResizeFileSize = value
            RaisePropertyChanged("IsEnabledResizeFileSize")
            CalculateResizedFileSize()
            SaveSetting()
        End Set
    End Property

    ''' <summary>
    ''' 画像をリサイズ
    ''' </summary>
    Private Sub ChangeResizedPicture()
        ' Nothing is rendered until SetPictureFromStream has created a preview bitmap.
        If ResizedPicture Is Nothing Then Return

        ' The original is encoded at the selected factor and the current Quality, with VB rounding
        ' of the sizes; for example 4000x3000 at 0.25 gives 1000x750, and 333 at 0.5 gives 166
        ' because 166.5 rounds to even.
        Using stream As MemoryStream = New MemoryStream
            '選択中のサイズと品質でJPEGとして書き出す
            OriginalPicture.SaveJpeg(stream, _
                CType((OriginalPicture.PixelWidth * SelectedPercentage.Percentage), Integer), _
                CType((OriginalPicture.PixelHeight * SelectedPercentage.Percentage), Integer), _
                0, Quality)

            '書き出しでシークが最後にあるので、先頭に戻す
            stream.Seek(0, SeekOrigin.Begin)
            Dim bitmapImage = New BitmapImage
            bitmapImage.SetSource(stream)
            bitmapImage.CreateOptions = BitmapCreateOptions.BackgroundCreation
            ' The decoded result replaces the preview, so the view shows the effect of the chosen
            ' quality, not only the new size.
            ResizedPicture = New WriteableBitmap(bitmapImage)

        End Using
        '品質を更新した場合ファイルサイズも変わっているはずだ
        CalculateResizedFileSize()
    End Sub

    Private Sub CalculateResizedFileSize()
        If Not Me.IsEnabledResizeFileSize Then Return
        If Me.SelectedPercentage Is Nothing Then Return
        '非同期で算出するので、一旦計算中の表示を行う
        If SelectedPercentage.Width >= 2000 OrElse SelectedPercentage.Height >= 2000 Then
            ' Sizes of 2000 pixels or more on either side are not estimated; for example 2400x1800
            ' at 100% shows this title, while at 75% (1800x1350) it is estimated.
            Me.ImageFileSize = NotCalculateTitle
        Else
            Me.ImageFileSize = CalculatingTitle
            ' Queued rather than run inline, so the calculating title is set first and replaced
            ' when the queued work runs.
            Me.Dispatcher.BeginInvoke(AddressOf DoCalculateResizedFileSize)
        End If

    End Sub

    ''' <summary>
    ''' 保存可能かどうか (判定としてリサイズサイズが選択されているかどうか)
    ''' </summary>
    Public ReadOnly Property CanSavePicture() As Boolean
        Get
            ' Saving is allowed once any scale entry is selected, whether chosen by the user or
            ' restored by LoadSetting.
            Return Not Me.SelectedPercentage Is Nothing
        End Get
    End Property

    ''' <summary>画像の品質</summary>
    ''' <returns>JPEG品質</returns>
    ''' <remarks>
    ''' 画面の品質調整スライダーに値する値
    ''' </remarks>
    Public Property Quality() As Integer
        Get
            Return Me._quality
        End Get
        Set(ByVal value As Integer)

            ' Store the quality before re-rendering, because ChangeResizedPicture and the estimate
            ' read Quality.
            Me._quality = value

            'リサイズ画像の変更
            ChangeResizedPicture()
            SaveSetting()

            RaisePropertyChanged("Quality")
        End Set
    End Property

    ''' <summary>画像データサイズ</summary>
    ''' <returns>数値の場合はKB単位に整形した文字列、それ以外はそのままの文字列</returns>
    Public Property ImageFileSize() As String
        Get
            Dim resultSize As Long
            ' A numeric value is a byte count shown in KB to two decimals: "153600" gives 150KB,
            ' "1500" gives 1.46KB and "0" gives 0KB; status titles pass through unchanged.
            If Long.TryParse(Me._imageFileSize, resultSize) Then
                '整形する
                Return String.Format("{0}KB", If(resultSize = 0, 0, Math.Round(resultSize / 1024, 2)))
            End If
            Return _imageFileSize
        End Get
        Private Set(ByVal value As String)
            Me._imageFileSize = value
            RaisePropertyChanged("ImageFileSize")
        End Set
    End Property
#Region "各設定の保存&ロード"
    ''' <summary>
    ''' 各設定の保存 (順番にあわせています)
    ''' </summary>
    Friend Sub SaveSetting()
        ' While a new source is being set, the re-render and the restore must not overwrite stored
        ' values.
        If _sourceStreamChanging Then Return

        ' The factor is stored rather than the entry, so it can be matched against the list built
        ' for the next picture; with no selection the old stored factor is kept.
        If SelectedPercentage IsNot Nothing Then _appSettings("Percentage") = SelectedPercentage.Percentage
        _appSettings("Quality") = Quality
        _appSettings("IsEnabledResizeFileSize") = IsEnabledResizeFileSize
    End Sub

    ''' <summary>
    ''' 各設定の復元
    ''' </summary>
    Friend Sub LoadSetting()
        ' The selection is restored only once a list exists, which happens only after a picture
        ' has been set.
        If Not PercentageSource Is Nothing Then
            If _appSettings.Contains("Percentage") Then

                Dim percentage As Double = CDbl(_appSettings("Percentage"))

                ' Matched by exact Double equality against the fixed factors, so a stored 0.5
                ' finds the 50% entry and a value not in the list leaves the selection Nothing.
                _selectedPercentage = PercentageSource.Where( _
                            Function(p) p.Percentage = percentage).FirstOrDefault
            Else
                ' With no stored factor the first entry (100%) is selected.
                _selectedPercentage = PercentageSource.First
            End If
            RaisePropertyChanged("SelectedPercentage")
        End If

        If _appSettings.Contains("Quality") Then
            ' Written to the field, not the property, so no re-render or save happens here;
            ' SetPictureFromStream renders right after LoadSetting.
            _quality = CType(_appSettings("Quality"), Integer)
        End If
        RaisePropertyChanged("Quality")

        If _appSettings.Contains("IsEnabledResizeFileSize") Then
            ' Set through the property so the estimate runs for the restored selection.
            IsEnabledResizeFileSize = CType(_appSettings("IsEnabledResizeFileSize"), Boolean)
        Else
            IsEnabledResizeFileSize = False
        End If

    End Sub
#End Region

    Private Sub DoCalculateResizedFileSize()
        SyncLock _syncRoot
            ' Checked again because estimation may have been turned off between queueing and
            ' running.
            If Not Me.IsEnabledResizeFileSize Then Return
            Dim writeBitmap As New WriteableBitmap(SelectedPercentage.Width, SelectedPercentage.Height)
            ' Reads the copy made by SaveJpegFile, not the caller's stream; LoadJpegStream locks
            ' _syncRoot again, which SyncLock allows on the thread that already holds it.
            Using fromStream = LoadJpegStream()
                writeBitmap.LoadJpeg(fromStream)
            End Using
            Using resizedStream As New MemoryStream()
                writeBitmap.SaveJpeg(resizedStream, SelectedPercentage.Width, SelectedPercentage.Height, 0, Me.Quality)
                ' The encoded length in bytes is the estimate, stored as digits so the
                ' ImageFileSize getter formats it as KB.
                Me.ImageFileSize = CStr(resizedStream.Length)
            End Using
        End SyncLock
        ' Forces a collection after the lock is released, when the temporary bitmap and streams
        ' are no longer referenced.
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Assigned from outside this class; CalculateResizedFileSize queues work on it without
    ''' checking for Nothing.
    ''' </summary>
    Public Property Dispatcher As System.Windows.Threading.Dispatcher
        Get
            Return _Dispatcher
        End Get
        Set(value As System.Windows.Threading.Dispatcher)
            _Dispatcher = value
        End Set
    End Property

End Class
