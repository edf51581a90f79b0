' Stands in for Silverlight's System.Windows.Controls: the elements the views use.
Imports System.Windows.Markup
Imports System.Windows.Media

Namespace System.Windows.Controls

    <ContentProperty("Children")>
    Public Class StackPanel
        Inherits FrameworkElement

        Public ReadOnly Property Children As New List(Of UIElement)
    End Class

    Public Class TextBlock
        Inherits FrameworkElement

        Public Shared ReadOnly TextProperty As New DependencyProperty(GetType(String))

        Public Property Text As String
            Get
                Return CStr(GetValue(TextProperty))
            End Get
            Set(value As String)
                SetValue(TextProperty, value)
            End Set
        End Property
    End Class

    Public Class Image
        Inherits FrameworkElement

        Public Shared ReadOnly SourceProperty As New DependencyProperty(GetType(ImageSource))

        Public Property Source As ImageSource
            Get
                Return CType(GetValue(SourceProperty), ImageSource)
            End Get
            Set(value As ImageSource)
                SetValue(SourceProperty, value)
            End Set
        End Property
    End Class

    Public Class Slider
        Inherits FrameworkElement

        Public Shared ReadOnly ValueProperty As New DependencyProperty(GetType(Double))

        Public Property Minimum As Double
        Public Property Maximum As Double

        ''' <summary>
        ''' Value is not kept between Minimum and Maximum here, unlike Silverlight's Slider, which
        ''' coerces it into that range.
        ''' </summary>
        Public Property Value As Double
            Get
                Return CDbl(GetValue(ValueProperty))
            End Get
            Set(value As Double)
                SetValue(ValueProperty, value)
            End Set
        End Property
    End Class

End Namespace
