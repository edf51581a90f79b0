Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Windows
Imports SkiaSharp
Imports Xunit

' The app's iso-store file and settings are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives the phone as a person does, in a folder of its own and with no stored settings.
Public MustInherit Class PhoneTest
    Implements IDisposable

    Private ReadOnly _folder As String = Directory.CreateTempSubdirectory("quickresize").FullName

    Protected Sub New()
        Directory.SetCurrentDirectory(_folder)
        Directory.CreateDirectory("Pictures")
        Using store = IsolatedStorageFile.GetUserStoreForApplication()
            store.DeleteFile("ApplicationSettings")
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(_folder, True)
    End Sub

    ' The screens the phone printed for these inputs, one line an input.
    Protected Shared Function RunPhone(inputs As String(), ParamArray args As String()) As List(Of String())
        Dim output As New StringWriter()
        Console.SetIn(New StringReader(String.Join(vbLf, inputs) & vbLf))
        Console.SetOut(output)
        Phone.Main(args)
        Dim screens As New List(Of String())
        For Each line In output.ToString().Split(vbLf, StringSplitOptions.RemoveEmptyEntries)
            If line.EndsWith("----") OrElse screens.Count = 0 Then screens.Add({}) Else screens(screens.Count - 1) = screens.Last().Append(line).ToArray()
        Next
        Return screens
    End Function

    Protected Shared Function ViewModel() As QuickResizeViewModel
        Return DirectCast(DirectCast(DirectCast(Application.Current, App).RootFrame.Content, MainPage).DataContext, QuickResizeViewModel)
    End Function

    ' Writes a JPEG of that size, a gradient, and returns its path.
    Protected Function Jpeg(name As String, width As Integer, height As Integer) As String
        Dim file = Path.Combine(_folder, name)
        Using bitmap As New SKBitmap(width, height), canvas As New SKCanvas(bitmap), paint As New SKPaint(), stream = IO.File.Create(file)
            paint.Shader = SKShader.CreateLinearGradient(New SKPoint(0, 0), New SKPoint(width, height), {SKColors.Red, SKColors.Blue}, SKShaderTileMode.Clamp)
            canvas.DrawPaint(paint)
            bitmap.Encode(stream, SKEncodedImageFormat.Jpeg, 90)
        End Using
        Return file
    End Function
End Class
