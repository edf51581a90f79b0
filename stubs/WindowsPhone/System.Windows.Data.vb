' Stands in for Silverlight's System.Windows.Data: bindings with Silverlight's rules.
Imports System.ComponentModel
Imports System.Reflection

Namespace System.Windows.Data

    Public Class Binding
        Friend ReadOnly Path As String

        Public Sub New(path As String)
            Me.Path = path
        End Sub

        Public Property Mode As BindingMode = BindingMode.OneWay
        Public Property Source As Object
    End Class

    Public Enum BindingMode
        OneWay = 1
        TwoWay = 3
    End Enum

    ' One binding of one element's property to the property of the same name as the binding's path.
    Friend Class BindingExpression
        Private ReadOnly _target As FrameworkElement
        Private ReadOnly _property As DependencyProperty
        Private ReadOnly _binding As Binding
        Private _source As Object
        Private _updating As Boolean

        Friend Sub New(target As FrameworkElement, dp As DependencyProperty, binding As Binding)
            _target = target
            _property = dp
            _binding = binding
        End Sub

        ' The source is the binding's Source when it is set, else the element's DataContext.
        Friend Sub Attach()
            Dim source = If(_binding.Source, _target.DataContext)
            If source IsNot _source Then
                Dim notifier = TryCast(_source, INotifyPropertyChanged)
                If notifier IsNot Nothing Then RemoveHandler notifier.PropertyChanged, AddressOf OnSourceChanged
                _source = source
                notifier = TryCast(_source, INotifyPropertyChanged)
                If notifier IsNot Nothing Then AddHandler notifier.PropertyChanged, AddressOf OnSourceChanged
            End If
            Update()
        End Sub

        Private Sub OnSourceChanged(sender As Object, e As PropertyChangedEventArgs)
            If e.PropertyName = _binding.Path Then Update()
        End Sub

        Private Function SourceProperty() As PropertyInfo
            Return _source?.GetType().GetProperty(_binding.Path)
        End Function

        Private Sub Update()
            Dim p = SourceProperty()
            _updating = True
            Try
                _target.SetValue(_property, p?.GetValue(_source))
            Finally
                _updating = False
            End Try
        End Sub

        ' A change the user made to the element goes back to the source, in the source property's type.
        Friend Sub WriteBack(value As Object)
            Dim p = SourceProperty()
            If _binding.Mode <> BindingMode.TwoWay OrElse _updating OrElse p Is Nothing Then Return
            p.SetValue(_source, FrameworkElement.ConvertTo(value, p.PropertyType))
        End Sub
    End Class

End Namespace
