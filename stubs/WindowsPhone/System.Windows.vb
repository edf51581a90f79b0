' Stands in for Silverlight for Windows Phone's System.Windows: the application, the message box and the
' element tree with its DataContext, names and bindings.
Imports System.Windows.Data

Namespace System.Windows

    Public Class Application
        Private Shared _current As Application

        Public Event UnhandledException As EventHandler(Of ApplicationUnhandledExceptionEventArgs)

        Public Sub New()
            _current = Me
        End Sub

        Public Shared ReadOnly Property Current As Application
            Get
                Return _current
            End Get
        End Property

        Public ReadOnly Property Host As New Interop.SilverlightHost()

        Public Property RootVisual As UIElement

        ' The XAML loader: reads the view at the address into the component.
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Markup.XamlLoader.Load(component, resourceLocator)
        End Sub

        ' Hands an exception that escaped to the handlers; True when one of them marked it handled.
        Friend Function OnUnhandledException(exception As Exception) As Boolean
            Dim e As New ApplicationUnhandledExceptionEventArgs(exception)
            RaiseEvent UnhandledException(Me, e)
            Return e.Handled
        End Function
    End Class

    Public Class ApplicationUnhandledExceptionEventArgs
        Inherits EventArgs

        Friend Sub New(exception As Exception)
            ExceptionObject = exception
        End Sub

        Public ReadOnly Property ExceptionObject As Exception
        Public Property Handled As Boolean
    End Class

    Public NotInheritable Class MessageBox
        ' The phone shows the message on the console and the user takes it with OK.
        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton) As MessageBoxResult
            Console.WriteLine("[{0}] {1}", caption, messageBoxText)
            Return MessageBoxResult.OK
        End Function
    End Class

    Public Enum MessageBoxButton
        OK
    End Enum

    Public Enum MessageBoxResult
        OK = 1
    End Enum

    Public Enum Visibility
        Visible
        Collapsed
    End Enum

    Public Class DependencyObject
        ' One UI thread, so one dispatcher for every object.
        Public ReadOnly Property Dispatcher As Threading.Dispatcher
            Get
                Return Threading.Dispatcher.Current
            End Get
        End Property
    End Class

    Public NotInheritable Class DependencyProperty
        Friend ReadOnly PropertyType As Type

        Friend Sub New(propertyType As Type)
            Me.PropertyType = propertyType
        End Sub
    End Class

    Public Class UIElement
        Inherits DependencyObject

        Public Property Visibility As Visibility
    End Class

    Public Class FrameworkElement
        Inherits UIElement

        Private ReadOnly _values As New Dictionary(Of DependencyProperty, Object)
        Private ReadOnly _bindings As New Dictionary(Of DependencyProperty, BindingExpression)
        Private ReadOnly _names As New Dictionary(Of String, Object)
        Private _dataContext As Object
        Friend Parent As FrameworkElement
        Friend ReadOnly Kids As New List(Of FrameworkElement)

        Public Property Name As String
        Public Property Language As Markup.XmlLanguage

        ' Inherited from the parent unless set here; setting it makes the bindings below read their source again.
        Public Property DataContext As Object
            Get
                Return If(_dataContext IsNot Nothing OrElse Parent Is Nothing, _dataContext, Parent.DataContext)
            End Get
            Set(value As Object)
                _dataContext = value
                Refresh()
            End Set
        End Property

        Private Sub Refresh()
            For Each expression In _bindings.Values
                expression.Attach()
            Next
            For Each kid In Kids.Where(Function(k) k._dataContext Is Nothing)
                kid.Refresh()
            Next
        End Sub

        ' A name registered by the XAML loader in this element or in one it stands in.
        Public Function FindName(name As String) As Object
            Dim found As Object = Nothing
            If _names.TryGetValue(name, found) OrElse Parent Is Nothing Then Return found
            Return Parent.FindName(name)
        End Function

        Friend Sub RegisterName(name As String, element As Object)
            _names(name) = element
        End Sub

        Public Sub SetBinding(dp As DependencyProperty, binding As Binding)
            Dim expression As New BindingExpression(Me, dp, binding)
            _bindings(dp) = expression
            expression.Attach()
        End Sub

        Friend Function GetValue(dp As DependencyProperty) As Object
            Dim value As Object = Nothing
            _values.TryGetValue(dp, value)
            Return value
        End Function

        ' Stores the value in the property's type; a two-way binding hands the change on to its source.
        Friend Sub SetValue(dp As DependencyProperty, value As Object)
            value = ConvertTo(value, dp.PropertyType)
            _values(dp) = value
            Dim expression As BindingExpression = Nothing
            If _bindings.TryGetValue(dp, expression) Then expression.WriteBack(value)
        End Sub

        Friend Shared Function ConvertTo(value As Object, type As Type) As Object
            If value Is Nothing OrElse type.IsInstanceOfType(value) Then Return value
            Return Convert.ChangeType(value, type, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace

Namespace System.Windows.Interop

    Public NotInheritable Class SilverlightHost
        Public ReadOnly Property Settings As New Settings()
    End Class

    Public NotInheritable Class Settings
        Public Property EnableFrameRateCounter As Boolean
    End Class

End Namespace
