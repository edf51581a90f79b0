' Stands in for Silverlight's System.Windows.Threading: the UI thread's queue, which the phone runs after each input.
Imports System.Threading

Namespace System.Windows.Threading

    Public NotInheritable Class Dispatcher
        Friend Shared ReadOnly Current As New Dispatcher()
        Private ReadOnly _queue As New Queue(Of Action)

        Public Sub BeginInvoke(a As Action)
            _queue.Enqueue(a)
        End Sub

        ' Runs the queue until it is empty, work queued meanwhile included. An exception goes to
        ' Application.UnhandledException; when no handler marks it handled, it ends the run.
        Friend Sub Run()
            Do While _queue.Count > 0
                Dim work = _queue.Dequeue()
                Try
                    work()
                Catch ex As Exception
                    If Not Application.Current.OnUnhandledException(ex) Then Throw
                End Try
            Loop
        End Sub
    End Class

    ' Work posted to the UI thread's context is queued on its dispatcher.
    Public Class DispatcherSynchronizationContext
        Inherits SynchronizationContext

        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            Dispatcher.Current.BeginInvoke(Sub() d(state))
        End Sub
    End Class

End Namespace
