''' <summary>
''' Checks ZenleVio's own rules around the camera: the text of ErrorMessage, the focus limits, and
''' that every camera call made before Init answers NotInit.
''' </summary>
Public Class ZenleVioTests

    <Fact>
    Public Sub ErrorMessageNamesTheCameraFromOneAndCarriesTheLastErrorDetail()
        ConnectDfkCamera()
        Dim camera As New ZenleVio()
        Assert.Equal("No Error", camera.ErrorMessage(camera.Init(CameraType.ctDFK)))
        Assert.Equal(CameraError.None, camera.Close())
        ' Close drops the DFK object, so Init on the same instance fails inside the software.
        Dim ceError As CameraError = camera.Init(CameraType.ctDFK, iCameraNumber:=2)
        Assert.Equal(CameraError.SoftwareError, ceError)
        ' The message numbers the camera from one, so iCameraNumber 2 shows as Camera 3, and the
        ' later messages keep that number.
        Assert.StartsWith("Camera 3 Internal software error has occured" & vbNewLine & "Camera Init Error: ", camera.ErrorMessage(ceError))
        Assert.Equal("Camera 3 Initialize Failure", camera.ErrorMessage(CameraError.InitFailure))
        Assert.Equal("Camera 3 Undefined Error", camera.ErrorMessage(CType(99, CameraError)))
    End Sub

    <Fact>
    Public Sub FocusIsCappedAt1400AndOnlyDecrementStopsAt400()
        ConnectDfkCamera()
        Dim camera As New ZenleVio()
        ' 1300 + 150 is capped at 1400; then 1400 - 1200 = 200 is raised to 400.
        Assert.Equal(CameraError.None, camera.Init(CameraType.ctDFK, iFocus:=1300))
        Assert.Equal(CameraError.None, camera.IncrementFocus(150))
        Assert.Equal(1400, camera.GetFocus())
        Assert.Equal(CameraError.None, camera.DecrementFocus(1200))
        Assert.Equal(400, camera.GetFocus())
        ' SetFocus caps 1500 at 1400 but, at the next step, keeps 200, so the floor of 400 belongs
        ' to DecrementFocus alone.
        Assert.Equal(CameraError.None, camera.SetFocus(1500))
        Assert.Equal(1400, camera.GetFocus())
        camera.SetFocus(200)
        Assert.Equal(200, camera.GetFocus())
        camera.Close()
    End Sub

    <Fact>
    Public Sub EveryCameraCallBeforeInitAnswersNotInit()
        Dim camera As New ZenleVio()
        Dim bmpImage As Bitmap = Nothing, sImage As IO.MemoryStream = Nothing, iStatus As Integer
        Dim sSerialNumber As String = Nothing, iX As Integer = 5, iY As Integer = 5
        Assert.Equal(CameraError.NotInit, camera.GetImage(0, 0, 0, bmpImage, sImage, iStatus))
        ' GetImage before Init sets iStatus to 3 as well as answering NotInit.
        Assert.Equal(3, iStatus)
        For Each ceError As CameraError In {camera.Activate(), camera.Deactivate(), camera.DisplayImage(IntPtr.Zero, IntPtr.Zero),
                camera.LiveImage(IntPtr.Zero, IntPtr.Zero, True), camera.SetFocus(900), camera.IncrementFocus(1), camera.DecrementFocus(1),
                camera.GetSerialNumber(sSerialNumber), camera.GetImageSize(iX, iY), camera.Close()}
            Assert.Equal(CameraError.NotInit, ceError)
        Next
        ' iX and iY start at 5, so a sum of 0 shows that GetImageSize wrote its outputs while
        ' answering NotInit.
        Assert.Equal(0, iX + iY)
    End Sub

End Class
