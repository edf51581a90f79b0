' Stands in for Microsoft.Phone.Tasks: the phone's photo chooser, which asks for a photo's path on the console.
Imports System.IO
Imports System.Windows.Threading

Namespace Microsoft.Phone.Tasks

    Public Class PhotoChooserTask
        Public Event Completed As EventHandler(Of PhotoResult)

        ' The chooser opens once the caller's handler has returned. A path completes with OK and the photo open;
        ' an empty line or the end of input cancels.
        Public Sub Show()
            Dispatcher.Current.BeginInvoke(
                Sub()
                    Console.Write("photo: ")
                    Dim path = Console.ReadLine()
                    If String.IsNullOrEmpty(path) Then
                        RaiseEvent Completed(Me, New PhotoResult(TaskResult.Cancel, Nothing))
                    Else
                        RaiseEvent Completed(Me, New PhotoResult(TaskResult.OK, File.OpenRead(path)))
                    End If
                End Sub)
        End Sub
    End Class

    Public Class PhotoResult
        Inherits EventArgs

        Friend Sub New(taskResult As TaskResult, chosenPhoto As Stream)
            Me.TaskResult = taskResult
            Me.ChosenPhoto = chosenPhoto
        End Sub

        Public ReadOnly Property TaskResult As TaskResult
        Public ReadOnly Property ChosenPhoto As Stream
    End Class

    Public Enum TaskResult
        None
        OK
        Cancel
    End Enum

End Namespace
