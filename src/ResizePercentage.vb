''' <summary>
''' リサイズのための情報を管理するためのクラス
''' </summary>
Public Class ResizePercentage
    Private _OriginalWidth As Integer
    Private _OriginalHeight As Integer

    Private _Width As Integer
    Private _Height As Integer
    Private _Percentage As Double

    ''' <summary>
    ''' Keeps the factor and original size, and derives the target size with VB rounding; 333x250 at
    ''' 0.5 gives 166x125, because 166.5 rounds to even.
    ''' </summary>
    Public Sub New(width As Integer, height As Integer, percentage As Double)
        Me.Percentage = percentage
        OriginalWidth = width
        OriginalHeight = height
        Me.Width = CType(width * percentage, Integer)
        Me.Height = CType(height * percentage, Integer)
    End Sub

    Public Property OriginalWidth As Integer
        Get
            Return _OriginalWidth
        End Get
        Set(value As Integer)
            _OriginalWidth = value
        End Set
    End Property

    Public Property OriginalHeight As Integer
        Get
            Return _OriginalHeight
        End Get
        Set(value As Integer)
            _OriginalHeight = value
        End Set
    End Property

    Public Property Width As Integer
        Get
            Return _Width
        End Get
        Set(value As Integer)
            _Width = value
        End Set
    End Property

    Public Property Height As Integer
        Get
            Return _Height
        End Get
        Set(value As Integer)
            _Height = value
        End Set
    End Property

    Public Property Percentage As Double
        Get
            Return _Percentage
        End Get
        Set(value As Double)
            _Percentage = value
        End Set
    End Property

    ''' <summary>
    ''' List text, for example "75% (750x600)"; 0.125 shows as "12.5%".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}% ({1}x{2})", (Me.Percentage * 100).ToString, Me.Width, Me.Height)
    End Function
End Class
