''' <summary>
''' Supplies read-only caption strings that the about page binds to through its data context. The
''' application name is a fixed literal. The other five properties read localized strings from the
''' resource class, so those captions follow the current UI culture.
''' </summary>
Public Class AboutViewModel
    ' 他アプリケーション名
    Public ReadOnly Property ApplicationTitle() As String
        Get
            Return "QuickResize"
        End Get
    End Property

    ' 画質
    Public ReadOnly Property QualityTitle() As String
        Get
            Return My.Resources.Resources.Quality
        End Get
    End Property

    ' リサイズ後のファイルサイズ
    Public ReadOnly Property ResizedFileSizeTitle() As String
        Get
            Return My.Resources.Resources.ResizedFileSize
        End Get
    End Property

    ' 写真を選択
    Public ReadOnly Property ChooseTitle() As String
        Get
            Return My.Resources.Resources.Choose
        End Get
    End Property

    ' リサイズして保存
    Public ReadOnly Property SaveTitle() As String
        Get
            Return My.Resources.Resources.Save
        End Get
    End Property

    ' About
    Public ReadOnly Property AboutTitle() As String
        Get
            Return My.Resources.Resources.About
        End Get
    End Property
End Class
