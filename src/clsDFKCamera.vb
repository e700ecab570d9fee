''' <summary>
''' DFK cameras, driven through IC Imaging Control. Each camera opened by Init is kept under its
''' 0-based number; Activate, Deactivate and the dialogs act on every camera that is open.
''' </summary>
Public Class clsDFKCamera

    Private gCameras As New Dictionary(Of Integer, TIS.Imaging.ICImagingControl)

    ''' <summary>
    ''' Opens the iCameraNumber-th connected camera. 0 is success, 1 means no such camera and 2 that
    ''' it did not open.
    ''' </summary>
    Public Function Init(ByVal iCameraNumber As Integer) As Integer
        Dim icCamera As New TIS.Imaging.ICImagingControl
        Dim devices As TIS.Imaging.Device() = icCamera.Devices
        If iCameraNumber < 0 OrElse iCameraNumber >= devices.Length Then
            icCamera.Dispose()
            Return 1
        End If
        icCamera.Device = devices(iCameraNumber).Name
        If icCamera.DeviceValid = False Then
            icCamera.Dispose()
            Return 2
        End If
        gCameras(iCameraNumber) = icCamera
        Return 0
    End Function

    Public Function Activate() As Integer
        For Each icCamera As TIS.Imaging.ICImagingControl In gCameras.Values
            icCamera.LiveStart()
        Next
        Return 0
    End Function

    Public Function Deactivate() As Integer
        For Each icCamera As TIS.Imaging.ICImagingControl In gCameras.Values
            icCamera.LiveStop()
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Snaps a frame of camera iCameraNumber into a new Bitmap; False when the camera is not open or
    ''' the snap fails.
    ''' </summary>
    Public Function GetImage(ByVal iCameraNumber As Integer, ByRef bmpImage As System.Drawing.Bitmap) As Boolean
        bmpImage = Nothing
        If gCameras.ContainsKey(iCameraNumber) = False Then
            Return False
        End If
        Try
            gCameras(iCameraNumber).MemorySnapImage()
            bmpImage = New System.Drawing.Bitmap(gCameras(iCameraNumber).ImageActiveBuffer.Bitmap)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Close(ByVal iCameraNumber As Integer) As Integer
        If gCameras.ContainsKey(iCameraNumber) = False Then
            Return 1
        End If
        gCameras(iCameraNumber).LiveStop()
        gCameras(iCameraNumber).Dispose()
        gCameras.Remove(iCameraNumber)
        Return 0
    End Function

    Public Function GetSerialNumber(ByVal iCameraNumber As Integer, ByRef sSerialNumber As String) As Integer
        If gCameras.ContainsKey(iCameraNumber) = False Then
            Return 1
        End If
        If gCameras(iCameraNumber).DeviceCurrent.GetSerialNumber(sSerialNumber) = False Then
            Return 2
        End If
        Return 0
    End Function

    Public Sub ShowSettingsDialog()
        For Each icCamera As TIS.Imaging.ICImagingControl In gCameras.Values
            icCamera.ShowDeviceSettingsDialog()
        Next
    End Sub

    Public Sub ShowPropertyDialog()
        For Each icCamera As TIS.Imaging.ICImagingControl In gCameras.Values
            icCamera.ShowPropertyDialog()
        Next
    End Sub

End Class
