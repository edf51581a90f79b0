' Stands in for XNA's media library: the folder Pictures in the current directory. A token is a file name in it.
Imports System.IO

Namespace Microsoft.Xna.Framework.Media

    Public NotInheritable Class MediaLibrary
        Implements IDisposable

        Private Const Folder = "Pictures"

        Public Function GetPictureFromToken(token As String) As Picture
            Return New Picture(Path.Combine(Folder, token))
        End Function

        ' Writes Pictures/Saved Pictures/name.
        Public Function SavePicture(name As String, source As Stream) As Picture
            Dim target = Path.Combine(Folder, "Saved Pictures", name)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            Using file = IO.File.Create(target)
                source.CopyTo(file)
            End Using
            Return New Picture(target)
        End Function

        ' The library keeps no file open between calls.
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class Picture
        Implements IDisposable

        Private ReadOnly _path As String

        Friend Sub New(path As String)
            _path = path
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(_path)
            End Get
        End Property

        Public Function GetImage() As Stream
            Return File.OpenRead(_path)
        End Function

        ' Each image stream is the caller's to close.
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
