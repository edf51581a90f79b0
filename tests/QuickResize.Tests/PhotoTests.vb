Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Windows.Media.Imaging
Imports Xunit

''' <summary>
''' Checks choosing a photo, which fills the preview and five size choices, then picking a size,
''' sliding the quality, a file that is not a JPEG, and how the sizes are rounded.
''' </summary>
Public Class PhotoTests
    Inherits PhoneTest

    <Fact>
    Public Sub ChoosingAPhotoFillsTheSizesAndPreviewAndACancelKeepsThem()
        ' An empty path at the third chooser is a cancel.
        Dim screens = RunPhone({"button 1", Jpeg("a.jpg", 400, 300), "button 1", Jpeg("b.jpg", 200, 100), "button 1", ""})
        ' Five sizes run from 100% down to 12.5%, and the first is selected; 400x300 at 12.5% is
        ' 50x37.5, which rounds to 38.
        Assert.Equal({"QuickResize", "[image 400x300]", "[list]", "* 1. 100% (400x300)", "  2. 75% (300x225)", "  3. 50% (200x150)",
                      "  4. 25% (100x75)", "  5. 12.5% (50x38)", "品質", "[slider 70]", "button 1: 選択", "button 2: 保存"}, screens(1).Take(12))
        Assert.Equal({"[image 200x100]", "[list]", "* 1. 100% (200x100)"}, screens(2).Skip(1).Take(3))
        Assert.Equal(screens(2), screens(3))
    End Sub

    <Fact>
    Public Sub PickingASizeRendersAndStoresIt()
        Dim screens = RunPhone({"button 1", Jpeg("a.jpg", 400, 300), "pick 3"})
        Assert.Equal({"[image 200x150]", "[list]", "  1. 100% (400x300)", "  2. 75% (300x225)", "* 3. 50% (200x150)"}, screens(2).Skip(1).Take(5))
        ' Picking also stores the fraction 0.5 under Percentage.
        Assert.Equal(0.5, IsolatedStorageSettings.ApplicationSettings("Percentage"))
    End Sub

    <Fact>
    Public Sub SlidingTheQualityReencodesThePreview()
        Dim screens = RunPhone({"button 1", Jpeg("a.jpg", 400, 300), "slide 30"})
        Assert.Contains("[slider 30]", screens(2))
        Dim vm = ViewModel()
        Assert.Equal(30, vm.Quality)
        Using expected As New MemoryStream()
            ' No size was picked, so the expected preview is the full 400x300 image re-encoded at
            ' quality 30 and then decoded.
            vm.OriginalPicture.SaveJpeg(expected, 400, 300, 0, 30)
            expected.Position = 0
            Assert.Equal(BitmapSource.Decode(expected).Bytes, vm.ResizedPicture.Bitmap.Bytes)
        End Using
    End Sub

    <Fact>
    Public Sub AFileThatIsNotAJpegShowsTheErrorAndTheAppRunsOn()
        Dim text = Path.GetFullPath("note.txt")
        File.WriteAllText(text, "not a picture")
        Dim screens = RunPhone({"button 1", text, "menu 2"})
        Assert.Contains(screens(0), Function(line) line.StartsWith("photo: [Error] "))
        Assert.Equal("このサイトについて", screens(2).Last())
    End Sub

    <Fact>
    Public Sub ASizeIsRoundedHalfToEvenAndNamedByPercentage()
        ' 1002 x 0.75 is 751.5 and goes to the even 752; 1001 x 0.5 is 500.5 and goes to 500.
        Assert.Equal(752, New ResizePercentage(1002, 1002, 0.75).Width)
        Assert.Equal(500, New ResizePercentage(1001, 1001, 0.5).Height)
        Assert.Equal("12.5% (500x375)", New ResizePercentage(4000, 3000, 0.125).ToString())
    End Sub
End Class
