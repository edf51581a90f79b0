' Stands in for Microsoft.Phone.Reactive, handing on to System.Reactive.
Imports System.Reactive

Namespace Microsoft.Phone.Reactive

    Public NotInheritable Class Observable
        ''' <summary>
        ''' Yields System.Reactive's EventPattern items instead of the phone library's IEvent items.
        ''' </summary>
        Public Shared Function FromEvent(Of TEventArgs)(target As Object, eventName As String) As IObservable(Of EventPattern(Of TEventArgs))
            Return Global.System.Reactive.Linq.Observable.FromEventPattern(Of TEventArgs)(target, eventName)
        End Function
    End Class

End Namespace
