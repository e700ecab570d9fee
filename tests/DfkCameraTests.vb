''' <summary>
''' Drives a ZenleVio on a DFK camera whose view is a picture file in the folder named by
''' DFK_CAMERAS. The tests cover capture, the serial number, the two dialogs, and failure when the
''' folder holds no camera. ConnectDfkCamera must run before Init, because the DFK layer reads that
''' folder when it opens a camera.
''' </summary>
Public Class DfkCameraTests

    <Fact>
    Public Sub CapturesWhatTheCameraSeesAndGivesItsSerialNumber()
        Dim sPicture As String = ConnectDfkCamera()
        Dim camera As New ZenleVio()
        Assert.Equal(CameraError.None, camera.Init(CameraType.ctDFK))
        Assert.Equal(CameraError.AlreadyInit, camera.Init(CameraType.ctDFK))
        Assert.Equal(CameraError.None, camera.Activate())
        Dim bmpImage As Bitmap = Nothing, sImage As IO.MemoryStream = Nothing, iStatus As Integer
        Assert.Equal(CameraError.None, camera.GetImage(0, 0, 0, bmpImage, sImage, iStatus))
        Using expected As New Bitmap(sPicture)
            Assert.Equal(expected.Size, bmpImage.Size)
            For y As Integer = 0 To expected.Height - 1
                For x As Integer = 0 To expected.Width - 1
                    ' Pixels are compared one by one, so the capture must be an exact copy of the
                    ' PNG's pixels.
                    Assert.Equal(expected.GetPixel(x, y), bmpImage.GetPixel(x, y))
                Next
            Next
        End Using
        Dim sSerialNumber As String = Nothing
        Assert.Equal(CameraError.None, camera.GetSerialNumber(sSerialNumber))
        ' The serial number is the picture's file name without its extension.
        Assert.Equal("41210007", sSerialNumber)
        Assert.Equal(CameraError.None, camera.Deactivate())
        ' With the live video stopped there is no frame to snap.
        Assert.Equal(CameraError.AcquireFailure, camera.GetImage(0, 0, 0, bmpImage, sImage, iStatus))
        Assert.Equal(CameraError.None, camera.Close())
    End Sub

    <Fact>
    Public Sub InitWithNoCameraConnectedFails()
        Environment.SetEnvironmentVariable("DFK_CAMERAS", NewFolder())
        Dim camera As New ZenleVio()
        ' An empty folder lists no device, so the DFK layer finds no such camera and ZenleVio
        ' answers InitFailure.
        Assert.Equal(CameraError.InitFailure, camera.Init(CameraType.ctDFK))
        Assert.False(camera.GetInit())
    End Sub

    <Fact>
    Public Sub DialogsShowTheOpenCamera()
        ConnectDfkCamera()
        Dim camera As New ZenleVio()
        camera.Init(CameraType.ctDFK)
        Dim shown As New List(Of String)
        ' The timer ticks through the modal loop of ShowDialog, so every 100 ms it can close
        ' whatever dialog is up; any form with an AcceptButton is taken as a device dialog.
        Using closer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' The open forms are copied first because clicking OK
                                        ' closes a form and changes the collection being walked.
                                        For Each dialog As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray()
                                            If dialog.AcceptButton IsNot Nothing Then
                                                shown.Add(dialog.Text & ": " & dialog.Controls(0).Text)
                                                dialog.AcceptButton.PerformClick()
                                            End If
                                        Next
                                    End Sub
            closer.Start()
            camera.ShowSettingsDialog()
            camera.ShowPropertiesDialog()
        End Using
        Assert.Equal({"Device Settings: Device: DFK 41210007" & vbNewLine & "Serial number: 41210007",
                      "Properties: Device: DFK 41210007" & vbNewLine & "Serial number: 41210007"}, shown)
        camera.Close()
    End Sub

End Class
