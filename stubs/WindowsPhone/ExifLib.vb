' Stands in for ExifLib: the size in a JPEG's frame header, read through SkiaSharp.
Imports System.IO
Imports SkiaSharp

Namespace ExifLib

    Public NotInheritable Class ExifReader
        ' Reads from the stream's position; anything that is not a JPEG throws.
        Public Shared Function ReadJpeg(stream As Stream, name As String) As JpegInfo
            Using data = SKData.Create(stream), codec = SKCodec.Create(data)
                If codec Is Nothing OrElse codec.EncodedFormat <> SKEncodedImageFormat.Jpeg Then Throw New InvalidDataException(name & " is not a JPEG file.")
                Return New JpegInfo With {.Width = codec.Info.Width, .Height = codec.Info.Height}
            End Using
        End Function
    End Class

    Public Class JpegInfo
        Public Property Width As Integer
        Public Property Height As Integer
    End Class

End Namespace
