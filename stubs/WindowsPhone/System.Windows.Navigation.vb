' Stands in for Silverlight's System.Windows.Navigation: what a page is told of its navigation.
Imports Microsoft.Phone.Controls

Namespace System.Windows.Navigation

    Public Class NavigationEventArgs
        Inherits EventArgs

        Friend Sub New(content As Object, uri As Uri)
            Me.Content = content
            Me.Uri = uri
        End Sub

        Public ReadOnly Property Content As Object
        Public ReadOnly Property Uri As Uri
    End Class

    Public Class NavigationFailedEventArgs
        Inherits EventArgs

        Friend Sub New(uri As Uri, exception As Exception)
            Me.Uri = uri
            Me.Exception = exception
        End Sub

        Public ReadOnly Property Uri As Uri
        Public ReadOnly Property Exception As Exception
    End Class

    ''' <summary>
    ''' Offers only Navigate, unlike Silverlight's NavigationService, which also has GoBack and
    ''' CanGoBack.
    ''' </summary>
    Public NotInheritable Class NavigationService
        Private ReadOnly _frame As PhoneApplicationFrame

        Friend Sub New(frame As PhoneApplicationFrame)
            _frame = frame
        End Sub

        Public Function Navigate(source As Uri) As Boolean
            Return _frame.Navigate(source)
        End Function
    End Class

    Public NotInheritable Class NavigationContext
        Friend Sub New(queryString As IDictionary(Of String, String))
            Me.QueryString = queryString
        End Sub

        Public ReadOnly Property QueryString As IDictionary(Of String, String)
    End Class

End Namespace
