''' <summary>
''' Drives a ZenleVio on a Sensoray 2250 whose input frame is the picture named by MID2250_FRAME.
''' GetImage, before and after LiveImage with either flag, must give a 640 by 480 red-over-blue
''' image. A missing frame must make acquisition fail, and a missing variable must make Init fail.
''' </summary>
Public Class SensorayTests

    Private Sub AssertRedOverBlue(ByVal camera As ZenleVio)
        ' iStatus starts at -1, so the check for 0 shows that GetImage wrote it.
        Dim bmpImage As Bitmap = Nothing, sImage As IO.MemoryStream = Nothing, iStatus As Integer = -1
        Assert.Equal(CameraError.None, camera.GetImage(0, 0, 0, bmpImage, sImage, iStatus))
        Assert.Equal(0, iStatus)
        Assert.Equal(New Size(640, 480), bmpImage.Size)
        ' Rows 100 and 380 lie well inside the top and bottom halves of 480, so red above and blue
        ' below shows the frame was not turned upside down.
        Assert.Equal(Color.Red.ToArgb(), bmpImage.GetPixel(320, 100).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), bmpImage.GetPixel(320, 380).ToArgb())
    End Sub

    <Fact>
    Public Sub CapturesTheFrameTheRightWayUpAndLiveVideoComesBack()
        Dim sFrame As String = SavePicture(IO.Path.Combine(NewFolder(), "frame.bmp"), 720, 480, Color.Red, Color.Blue)
        Environment.SetEnvironmentVariable("MID2250_FRAME", sFrame)
        Dim camera As New ZenleVio()
        Assert.Equal(CameraError.None, camera.Init(CameraType.ctSensoray2250))
        AssertRedOverBlue(camera)
        Assert.Equal(CameraError.None, camera.LiveImage(IntPtr.Zero, IntPtr.Zero, True))
        AssertRedOverBlue(camera)
        Assert.Equal(CameraError.None, camera.LiveImage(IntPtr.Zero, IntPtr.Zero, False))
        AssertRedOverBlue(camera)
        ' With the board's input gone both tries fail, and CameraStatus holds the driver's code.
        IO.File.Delete(sFrame)
        Dim bmpImage As Bitmap = Nothing, sImage As IO.MemoryStream = Nothing, iStatus As Integer
        Assert.Equal(CameraError.AcquireFailure, camera.GetImage(0, 0, 0, bmpImage, sImage, iStatus))
        Assert.Equal(&HE000, iStatus)
        Assert.Equal(CameraError.None, camera.Close())
        Assert.Equal(CameraError.NotInit, camera.Close())
    End Sub

    <Fact>
    Public Sub InitWithNoBoardFails()
        Environment.SetEnvironmentVariable("MID2250_FRAME", Nothing)
        Dim camera As New ZenleVio()
        Assert.Equal(CameraError.InitFailure, camera.Init(CameraType.ctSensoray2250))
        Assert.False(camera.GetInit())
    End Sub

End Class
