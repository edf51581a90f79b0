Imports System.IO
Imports SkiaSharp
Imports Xunit

''' <summary>
''' Checks saving the resized copy into Saved Pictures, and a start with a picture named in the
''' arguments, which opens already loaded and saves under its own name.
''' </summary>
Public Class SaveTests
    Inherits PhoneTest

    <Fact>
    Public Sub SavingWritesTheResizedCopyAndShowsTheMessage()
        Dim screens = RunPhone({"button 1", Jpeg("a.jpg", 400, 300), "pick 3", "button 2"})
        Dim saved = Directory.GetFiles(Path.Combine("Pictures", "Saved Pictures")).Single()
        ' The name carries the size and fourteen digits, and the file decodes at 200x150.
        Assert.Matches("^QuickResize_200x150_\d{14}\.jpg$", Path.GetFileName(saved))
        Using codec = SKCodec.Create(saved)
            Assert.Equal(New SKSizeI(200, 150), codec.Info.Size)
        End Using
        Assert.Equal("[保存完了] 保存しました。", screens(2).Last())
        Assert.Contains("button 2: 保存", screens(3))
    End Sub

    <Fact>
    Public Sub APictureFromTheHubOpensLoadedAndSavesUnderItsName()
        File.Copy(Jpeg("a.jpg", 400, 300), Path.Combine("Pictures", "hub.jpg"))
        ' The arguments name hub.jpg in Pictures; choosing is disabled, and returning from the
        ' about page restores the screen seen after the save.
        Dim screens = RunPhone({"button 2", "menu 2", "back"}, "--token", "hub.jpg")
        Assert.Equal({"[image 400x300]", "[list]", "* 1. 100% (400x300)"}, screens(0).Skip(1).Take(3))
        Assert.Contains("button 1: 選択 (disabled)", screens(0))
        Assert.True(File.Exists(Path.Combine("Pictures", "Saved Pictures", "hub.jpg")))
        Assert.Equal(screens(1), screens(3))
    End Sub
End Class
