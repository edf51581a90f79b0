Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  ローカライズされた文字列などを検索するための、厳密に型指定されたリソース クラスです。
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class Resources
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
        End Sub
        
        '''<summary>
        '''  このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("QuickResize.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  すべてについて、現在のスレッドの CurrentUICulture プロパティをオーバーライドします
        '''  現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  このサイトについてに類似したローカライズされた文字列を検索します。
        '''</summary>
        Friend Shared ReadOnly Property About() As String
            Get
                Return ResourceManager.GetString("About", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  計算中...に類似したローカライズされた文字列を検索します。
        '''</summary>
        Friend Shared ReadOnly Property Calculating() As String
            Get
                Return ResourceManager.GetString("Calculating", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  計算しない;に類似したローカライズされた文字列を検索します。
        '''</summary>
        Friend Shared ReadOnly Property NotCalculating() As String
            Get
                Return ResourceManager.GetString("NotCalculating", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  選択に類似したローカライズされた文字列を検索します。
        '''</summary>
        Friend Shared ReadOnly Property Choose() As String
            Get
                Return ResourceManager.GetString("Choose", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  品質に類似したローカライズされた文字列を検索します。
        '''</summary>
        Friend Shared ReadOnly Property Quality() As String
            Get
                Return ResourceManager.GetString("Quality", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  保存サイズに類似したローカライズされた文字列を検索します。
        '''</summary>
        Friend Shared ReadOnly Property ResizedFileSize() As String
            Get
                Return ResourceManager.GetString("ResizedFileSize", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  保存に類似したローカライズされた文字列を検索します。
        '''</summary>
        Friend Shared ReadOnly Property Save() As String
            Get
                Return ResourceManager.GetString("Save", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  保存しました。に類似したローカライズされた文字列を検索します。
        '''</summary>
        Friend Shared ReadOnly Property SavedMessage() As String
            Get
                Return ResourceManager.GetString("SavedMessage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  保存完了に類似したローカライズされた文字列を検索します。
        '''</summary>
        Friend Shared ReadOnly Property SavedMessageTitle() As String
            Get
                Return ResourceManager.GetString("SavedMessageTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  写真の保存サイズを予測する機能が有効です。無効にしますか？類似したローカライズされた文字列を検索します。
        '''</summary>
        Friend Shared ReadOnly Property ToDisableResizeFileSize() As String
            Get
                Return ResourceManager.GetString("ToDisableResizeFileSize", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  写真の保存サイズを予測する機能が無効です。有効にしますか？類似したローカライズされた文字列を検索します。
        '''</summary>
        Friend Shared ReadOnly Property ToEnableResizeFileSize() As String
            Get
                Return ResourceManager.GetString("ToEnableResizeFileSize", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
