Imports System.IO
Imports System.Windows.Media.Imaging
Imports Xunit

''' <summary>
''' Checks the saved-size estimate that menu 1 switches: when on, it shows the size of the JPEG a
''' save would write, follows the picked size and skips large photos, and its state, the size and
''' the quality survive a restart.
''' </summary>
Public Class EstimateTests
    Inherits PhoneTest

    ''' <summary>
    ''' Menu 1's text while the estimate is on; the tests use it to recognise that the estimate is
    ''' enabled.
    ''' </summary>
    Private Const ToDisable = "menu 1: 写真の保存サイズを予測する機能が有効です。無効にしますか？"

    ' The size of the JPEG that a save would write, in KB.
    Private Shared Function Saved(file As String, width As Integer, height As Integer) As String
        ' Encodes as a save at quality 70 would, and rounds the length in KB to two places.
        Dim bitmap As New WriteableBitmap(width, height)
        Using source = IO.File.OpenRead(file), target As New MemoryStream()
            bitmap.LoadJpeg(source)
            bitmap.SaveJpeg(target, width, height, 0, 70)
            Return $"{Math.Round(target.Length / 1024, 2)}KB"
        End Using
    End Function

    <Fact>
    Public Sub TheEstimateTurnsOnFollowsTheSizeAndTurnsOff()
        Dim photo = Jpeg("a.jpg", 400, 300)
        Dim screens = RunPhone({"button 1", photo, "menu 1", "pick 3", "menu 1"})
        ' screens(2) is the screen after menu 1; its items 9 to 14 run from the slider to the
        ' menu.
        Assert.Equal({"[slider 70]", "保存サイズ", Saved(photo, 400, 300), "button 1: 選択", "button 2: 保存", ToDisable}, screens(2).Skip(9).Take(6))
        Assert.Equal(Saved(photo, 200, 150), screens(3)(11))
        Assert.DoesNotContain("保存サイズ", screens(4))
        Assert.Contains("menu 1: 写真の保存サイズを予測する機能が無効です。有効にしますか？", screens(4))
    End Sub

    <Fact>
    Public Sub TheEstimateSkipsLargeSizesAndFormatsBytesAsKilobytes()
        Dim screens = RunPhone({"menu 1", "button 1", Jpeg("large.jpg", 2000, 1500)})
        Assert.Contains("計算しない;", screens(2))

        ' A new view model shows 0KB; a number is read as bytes, so 100000 is 97.65625 KB and
        ' shows as 97.66KB, while any other text passes through unchanged.
        Dim vm As New QuickResizeViewModel()
        Assert.Equal("0KB", vm.ImageFileSize)
        Dim fileSize = GetType(QuickResizeViewModel).GetProperty("ImageFileSize")
        fileSize.SetValue(vm, "100000")
        Assert.Equal("97.66KB", vm.ImageFileSize)
        fileSize.SetValue(vm, "計算中...")
        Assert.Equal("計算中...", vm.ImageFileSize)
    End Sub

    <Fact>
    Public Sub TheSettingsAreKeptForTheNextStart()
        Dim photo = Jpeg("a.jpg", 400, 300)
        RunPhone({"button 1", photo, "pick 3", "slide 30", "menu 1"})
        Dim screens = RunPhone({"button 1", photo})
        Assert.Equal({"[slider 30]", "保存サイズ", "0KB", "button 1: 選択", "button 2: 保存 (disabled)", ToDisable}, screens(0).Skip(4).Take(6))
        Assert.Contains("* 3. 50% (200x150)", screens(1))
    End Sub
End Class
