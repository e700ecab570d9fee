' Stand-in for The Imaging Source's IC Imaging Control .NET component and its DFK cameras, which
' can't be had here. Its cameras come from the folder that the environment variable DFK_CAMERAS
' names: each image file in it, sorted by name, is one connected camera, the file's picture is
' what that camera sees, and the file name without its extension is the camera's serial number.
Namespace TIS.Imaging

    Public Class Device
        Public ReadOnly Property Name As String
        Friend ReadOnly FilePath As String

        Friend Sub New(ByVal filePath As String)
            Me.FilePath = filePath
            Name = "DFK " & IO.Path.GetFileNameWithoutExtension(filePath)
        End Sub

        Public Function GetSerialNumber(ByRef serialNumber As String) As Boolean
            serialNumber = IO.Path.GetFileNameWithoutExtension(FilePath)
            Return True
        End Function
    End Class

    Public Class ImageBuffer
        Public Property Bitmap As Bitmap
    End Class

    Public Class ICImagingControl
        Inherits Control

        Private Shared ReadOnly ImageExtensions As String() = {".bmp", ".png", ".jpg", ".jpeg", ".gif", ".tif", ".tiff"}
        Private mDevice As Device
        Private mLiveVideoRunning As Boolean

        Public ReadOnly Property ImageActiveBuffer As New ImageBuffer

        ''' <summary>
        ''' The cameras connected now.
        ''' </summary>
        Public ReadOnly Property Devices As Device()
            Get
                Dim folder As String = Environment.GetEnvironmentVariable("DFK_CAMERAS")
                If String.IsNullOrEmpty(folder) OrElse Not IO.Directory.Exists(folder) Then
                    Return New Device() {}
                End If
                Return IO.Directory.GetFiles(folder).Where(Function(f) ImageExtensions.Contains(IO.Path.GetExtension(f).ToLowerInvariant())) _
                    .OrderBy(Function(f) IO.Path.GetFileName(f), StringComparer.Ordinal).Select(Function(f) New Device(f)).ToArray()
            End Get
        End Property

        ''' <summary>
        ''' Setting a connected camera's name opens it; any other name leaves no device open.
        ''' </summary>
        Public Property Device As String
            Get
                Return If(mDevice Is Nothing, "", mDevice.Name)
            End Get
            Set(ByVal value As String)
                LiveStop()
                mDevice = Devices.FirstOrDefault(Function(d) d.Name = value)
            End Set
        End Property

        Public ReadOnly Property DeviceCurrent As Device
            Get
                Return mDevice
            End Get
        End Property

        Public ReadOnly Property DeviceValid As Boolean
            Get
                Return mDevice IsNot Nothing
            End Get
        End Property

        Public Sub LiveStart()
            If Not DeviceValid Then
                Throw New InvalidOperationException("No device is open.")
            End If
            mLiveVideoRunning = True
        End Sub

        Public Sub LiveStop()
            mLiveVideoRunning = False
        End Sub

        ''' <summary>
        ''' Puts the camera's current picture into ImageActiveBuffer; the live stream must be running.
        ''' </summary>
        Public Sub MemorySnapImage()
            If Not mLiveVideoRunning Then
                Throw New InvalidOperationException("The live video is not running.")
            End If
            Using picture As Image = Image.FromFile(mDevice.FilePath)
                ImageActiveBuffer.Bitmap?.Dispose()
                ImageActiveBuffer.Bitmap = New Bitmap(picture)
            End Using
        End Sub

        Public Sub ShowDeviceSettingsDialog()
            ShowDeviceDialog("Device Settings")
        End Sub

        Public Sub ShowPropertyDialog()
            ShowDeviceDialog("Properties")
        End Sub

        Private Sub ShowDeviceDialog(ByVal title As String)
            Dim serialNumber As String = ""
            If DeviceValid Then
                mDevice.GetSerialNumber(serialNumber)
            End If
            Using dialog As New Form With {.Text = title, .Width = 320, .Height = 140, .FormBorderStyle = FormBorderStyle.FixedDialog}
                Dim info As New Label With {.Text = "Device: " & Device & vbNewLine & "Serial number: " & serialNumber, .Left = 10, .Top = 10, .Width = 290, .Height = 40}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Left = 115, .Top = 60}
                dialog.Controls.Add(info)
                dialog.Controls.Add(ok)
                dialog.AcceptButton = ok
                dialog.ShowDialog()
            End Using
        End Sub
    End Class

End Namespace
