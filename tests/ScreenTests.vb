''' <summary>
''' Paints the desktop red on the left half and blue on the right, opens the main form over the red
''' half and takes a screenshot, then checks the captured image and the pixel at 100, 24 of the
''' preview panel. Moving the pop-out, or the main window with realtime off, to x 700 over the blue
''' half should turn that preview pixel blue.
''' </summary>
Public Class ScreenTests

    Private Shared ReadOnly Red As Color = Color.FromArgb(200, 20, 30)
    Private Shared ReadOnly Blue As Color = Color.FromArgb(20, 40, 210)

    ''' <summary>
    ''' Starts RumShot over the red half of a red and blue desktop and takes a screenshot.
    ''' </summary>
    Private Function ShotOverRed() As RumShot.frmMain
        Wallpaper(Red, Blue)
        Dim Main As RumShot.frmMain = StartFresh()
        Main.Location = New Point(20, 300)
        ' Pumping lets the form repaint at its new place before the click, and then handle the
        ' click.
        Pump(300)
        Main._ButtonTake.PerformClick()
        Pump(300)
        Return Main
    End Function

    <Fact>
    Public Sub TakeScreenshotCapturesTheScreenAndPreviewsTheShotArea()
        Dim Main As RumShot.frmMain = ShotOverRed()

        Dim Shot As Bitmap = RumShot._Screen.ShotImage
        ' Pixels 100 and 1000 across are checked on opposite sides of the wallpaper's split at
        ' half the screen width.
        Assert.Equal(Red.ToArgb(), Shot.GetPixel(100, 900).ToArgb())
        Assert.Equal(Blue.ToArgb(), Shot.GetPixel(1000, 900).ToArgb())
        Assert.Equal(Red.ToArgb(), PreviewPixel(Main, 100, 24).ToArgb())
        Assert.True(Main._ButtonSave.Enabled)
        Assert.True(Main._ButtonPop.Visible)
        Main.Close()
    End Sub

    <Fact>
    Public Sub ThePopOutHandsBackTheSliceOfTheScreenUnderIt()
        Dim Main As RumShot.frmMain = ShotOverRed()

        Answering(Sub() Main._ButtonPop.PerformClick(),
                  Sub(Pop)
                      ' At x 700 the pop-out stands over blue, so closing it must hand the blue
                      ' slice back to the main preview.
                      Pop.Location = New Point(700, 500)
                      Pop.Close()
                  End Sub)
        Assert.Equal(Blue.ToArgb(), PreviewPixel(Main, 100, 24).ToArgb())
        Main.Close()
    End Sub

    <Fact>
    Public Sub MovingTheWindowAndLettingItStandReslicesThePreview()
        Dim Main As RumShot.frmMain = ShotOverRed()
        ' With realtime off, the preview is only resliced once the window has stood still.
        Main._CheckRealtime.Checked = False

        Main.Location = New Point(700, 300)
        Pump(300)
        ' After 300 ms the preview still shows the red slice.
        Assert.Equal(Red.ToArgb(), PreviewPixel(Main, 100, 24).ToArgb())
        Pump(1500)
        ' After 1500 ms more, the preview shows the blue slice under the new position.
        Assert.Equal(Blue.ToArgb(), PreviewPixel(Main, 100, 24).ToArgb())
        Main.Close()
    End Sub

End Class
