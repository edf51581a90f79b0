' Stands in for Silverlight's System.Windows.Media.Imaging and the phone's JPEG extensions, on SkiaSharp.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports SkiaSharp

Namespace System.Windows.Media

    Public MustInherit Class ImageSource
    End Class

End Namespace

Namespace System.Windows.Media.Imaging

    Public MustInherit Class BitmapSource
        Inherits ImageSource

        Friend Bitmap As SKBitmap

        Public ReadOnly Property PixelWidth As Integer
            Get
                Return Bitmap.Width
            End Get
        End Property

        Public ReadOnly Property PixelHeight As Integer
            Get
                Return Bitmap.Height
            End Get
        End Property

        ' Decodes the JPEG from the stream's position on and leaves the stream at its end.
        Friend Shared Function Decode(source As Stream) As SKBitmap
            Using copy As New MemoryStream()
                source.CopyTo(copy)
                Return SKBitmap.Decode(copy.ToArray())
            End Using
        End Function
    End Class

    Public Class BitmapImage
        Inherits BitmapSource

        Public Property CreateOptions As BitmapCreateOptions

        Public Sub SetSource(streamSource As Stream)
            Bitmap = Decode(streamSource)
        End Sub
    End Class

    Public Enum BitmapCreateOptions
        None = 0
        BackgroundCreation = 16
    End Enum

    Public Class WriteableBitmap
        Inherits BitmapSource

        ' A copy of the source's pixels.
        Public Sub New(source As BitmapSource)
            Bitmap = source.Bitmap.Copy()
        End Sub

        ' A blank bitmap.
        Public Sub New(pixelWidth As Integer, pixelHeight As Integer)
            Bitmap = New SKBitmap(pixelWidth, pixelHeight)
        End Sub
    End Class

    Public Module Extensions
        ' The bitmap becomes the decoded JPEG.
        <Extension>
        Public Sub LoadJpeg(bitmap As WriteableBitmap, source As Stream)
            bitmap.Bitmap = BitmapSource.Decode(source)
        End Sub

        ' Writes the bitmap scaled to targetWidth x targetHeight as a JPEG of that quality.
        <Extension>
        Public Sub SaveJpeg(bitmap As WriteableBitmap, targetStream As Stream, targetWidth As Integer, targetHeight As Integer, orientation As Integer, quality As Integer)
            Using scaled = bitmap.Bitmap.Resize(New SKImageInfo(targetWidth, targetHeight), New SKSamplingOptions(SKCubicResampler.Mitchell))
                scaled.Encode(targetStream, SKEncodedImageFormat.Jpeg, quality)
            End Using
        End Sub
    End Module

End Namespace
