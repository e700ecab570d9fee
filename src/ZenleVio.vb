' Puts two kinds of camera behind one COM-visible class and adds NI Vision color pattern matching
' on image files. The ctSensoray2250 type is driven through SN_ calls and the ctDFK type through a
' clsDFKCamera instance. Init picks the type once and stores it in gFrameGrabberType, and every
' later hardware method branches on that field. The hardware and focus methods return NotInit
' until gbInit is True. The expected order is construct, Init, then Activate, GetImage or
' LiveImage as needed, and finally Close. Failures come back as CameraError values rather than
' exceptions, and the exception text is kept in gLastErrorInfo for ErrorMessage to append.
Imports NationalInstruments.Vision
Imports NationalInstruments.Vision.WindowsForms
Imports NationalInstruments.Vision.Analysis
Imports System.IO
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' AutoDual exposes a class interface built from the public members to COM clients, so a COM client
''' sees exactly these methods and their signatures.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), _
System.Runtime.InteropServices.Guid("49C4E7C1-9FC4-4e00-B65F-66D38189CAC9"), _
ComVisibleAttribute(True)> _
Public Class ZenleVio


    ''' <summary>
    ''' Selects which branch each method's Select Case takes. ctNone, or any other value, matches no
    ''' branch, so those calls fall through to their default return.
    ''' </summary>
    Public Enum CameraType
        ctNone = 0
        ctSensoray2250 = 1
        ctDFK = 2
    End Enum

    ''' <summary>
    ''' Most public methods return one of these codes. ErrorMessage turns a code into text, and for
    ''' SoftwareError, NotSupported and VisionException it appends gLastErrorInfo.
    ''' </summary>
    Public Enum CameraError
        None = 0
        SoftwareError = 1
        NotInit = 2
        AlreadyInit = 3
        InitFailure = 4
        AcquireFailure = 5
        DisplayFailure = 6
        VisionFailure = 7
        PatternFailure = 8
        CountFailure = 9
        NotSupported = 10
        Close = 11
        VisionNothing = 12
        VisionProduct = 13
        VisionException = 14
    End Enum

    ''' <summary>
    ''' The two viewers are used only as image holders by ColorPatternMatch: NIVision takes the
    ''' source image and NIVision2 takes the template. Close disposes both.
    ''' </summary>
    Private NIVision As ImageViewer
    Private NIVision2 As ImageViewer
    Private SensorayFrameGrabber As DorrovelSensorayDLL.CameraClass
    Private DFKCamera As clsDFKCamera
    Private fSensoray As New Form()
    ''' <summary>
    ''' Set by Init even when initialization fails, and read by every later branch. An early return
    ''' from Init leaves the previous value in place.
    ''' </summary>
    Private gFrameGrabberType As CameraType
    ''' <summary>
    ''' Guard for the hardware methods. Set True only after a successful Init, and cleared by Close.
    ''' </summary>
    Private gbInit As Boolean
    Private gbImageToggle As Boolean

    ''' <summary>
    ''' Bit rate, 6,000,000, passed to SN_SetBitrate in both branches of LiveImage.
    ''' </summary>
    Private giBitRate As Int32 = 6000000 '2250
    Private swfpVideoPanel As Panel '2250
    Private swfpVideoForm As Form '2250
    ''' <summary>
    ''' Re-entry flag for GetImage. While it is True a second call returns AcquireFailure at once,
    ''' and every exit path after it is set resets it.
    ''' </summary>
    Private gbGettingImage As Boolean = False

    Private ipCamera As IntPtr
    Private giCameraNumber As Integer = 0
    Private giFocus As Integer
    Private giDevice2255 As Integer = 0
    Private gi2255ImageSize As Integer
    ''' <summary>
    ''' Holds the text of the most recent caught exception. Success never clears it, so it can
    ''' describe an older failure.
    ''' </summary>
    Private gLastErrorInfo As String

    '3.0.5.1 and higher
    Public Sub New()
        ' Any failure while creating the viewers or camera objects is shown in a message box
        ' rather than thrown, so construction always completes.
        Try
            gbInit = False
            gbImageToggle = False
            'Version 3.0.6.5 and higher
            'Version 3.1.5.0 and higher
            NIVision = New ImageViewer
            ' Both viewers exist after this constructor, which is what ColorPatternMatch requires.
            NIVision2 = New ImageViewer
            ' On a 64-bit OS SensorayFrameGrabber stays Nothing, while the ctSensoray2250 path
            ' still uses the SN_ calls.
            If System.Environment.Is64BitOperatingSystem = False Then  '(mod) 2021.10.22, For supporting 64bit OS
                SensorayFrameGrabber = New DorrovelSensorayDLL.CameraClass()
            End If
            DFKCamera = New clsDFKCamera
        Catch ex As Exception
            MsgBox("Camera support file. " & ex.Message & " " & ex.StackTrace, , "Create Camera Instance")
        End Try
    End Sub

    'Version 3.0.6.5 and higher
    'Version 3.1.5.0 and higher
    Public Sub New(ByVal bNI As Boolean)
        Try
            gbInit = False
            gbImageToggle = False

            ' With bNI False both viewers stay Nothing, and ColorPatternMatch then returns
            ' VisionNothing.
            If bNI = True Then
                NIVision = New ImageViewer
                NIVision2 = New ImageViewer
            End If
            If System.Environment.Is64BitOperatingSystem = False Then  '(mod) 2021.10.22, For supporting 64bit OS
                SensorayFrameGrabber = New DorrovelSensorayDLL.CameraClass()
            End If
            DFKCamera = New clsDFKCamera
        Catch ex As Exception
            MsgBox("Camera support file. " & ex.Message & " " & ex.StackTrace, , "Create Camera Instance")
        End Try
    End Sub


    ''' <summary>
    ''' Returns AlreadyInit on a second call without Close. focus and camera number are stored
    ''' before hardware setup, so they keep their new values even if setup fails. iFocus is stored
    ''' without the 400..1400 clamp the focus methods apply.
    ''' </summary>
    Public Function Init(ByVal ctFrameGrabber As CameraType, Optional ByRef swfpPanel As Panel = Nothing, Optional ByVal iCameraNumber As Integer = 0, Optional ByVal iFocus As Integer = 1160) As CameraError
        Dim ceError As CameraError = CameraError.None

        Try
            If gbInit = True Then
                Return (CameraError.AlreadyInit)
            End If
            giFocus = iFocus
            giCameraNumber = iCameraNumber


            ' For ctNone there is no matching Case, so the call returns None with gbInit still
            ' False, and later hardware calls return NotInit.
            Select Case ctFrameGrabber
                Case CameraType.ctSensoray2250
                    ' The 490x650 form holds a 480x640 panel at offset 5,5. Both are created here
                    ' and kept in fields, but they are not shown by this method.
                    swfpVideoForm = New Form
                    swfpVideoForm.Height = 650
                    swfpVideoForm.Width = 490
                    swfpVideoPanel = New Panel
                    swfpVideoForm.Controls.Add(swfpVideoPanel)
                    swfpVideoPanel.Left = 5
                    swfpVideoPanel.Top = 5
                    swfpVideoPanel.Height = 640
                    swfpVideoPanel.Width = 480
                    Dim iError As Integer
                    ' Each SN_ step after SN_Open calls SN_Close before returning InitFailure. The
                    ' device is therefore closed on any failure past the open, and gbInit stays
                    ' False.
                    iError = SN_Open()
                    If iError <> 0 Then
                        Return (CameraError.InitFailure)
                    End If
                    iError = SN_SetSource(MID2250_SOURCE.MID2250_SOURCE_COMPOSITE_0, 0)
                    If iError <> 0 Then
                        SN_Close()
                        Return (CameraError.InitFailure)
                    End If
                    iError = SN_SetVidSys(MID2250_VIDSYS.MID2250_VIDSYS_NTSC, 0)
                    If iError <> 0 Then
                        SN_Close()
                        Return (CameraError.InitFailure)
                    End If
                    ' Init configures MPEG-2 encoding with no bit rate. LiveImage later switches
                    ' to MPEG-4 at giBitRate.
                    iError = SN_SetEncodeType(MID2250_ENCODING.MID2250_ENCODE_MPEG2, 0)
                    If iError <> 0 Then
                        SN_Close()
                        Return (CameraError.InitFailure)
                    End If
                    iError = SN_StartStream(0)
                    If iError <> 0 Then
                        SN_Close()
                        Return (CameraError.InitFailure)
                    End If
                    iError = SN_SetFrameFilter(0, 0)
                    If iError <> 0 Then
                        SN_Close()
                        Return (CameraError.InitFailure)
                    End If
                    gbInit = True
                Case CameraType.ctDFK
                    ceError = CameraError.None
                    ' A nonzero result from DFKCamera.Init gives InitFailure. gFrameGrabberType is
                    ' still set to ctDFK below, while gbInit stays False.
                    Dim iError As Integer = DFKCamera.Init(iCameraNumber)
                    If iError <> 0 Then
                        ceError = CameraError.InitFailure
                    End If
                    If ceError = CameraError.None Then
                        gbInit = True
                    End If
            End Select
            gFrameGrabberType = ctFrameGrabber
            Return ceError
        Catch ex As Exception
            ' Exceptions become SoftwareError, and the message and stack trace are kept for
            ' ErrorMessage.
            gLastErrorInfo = "Camera Init Error: " & ex.Message & vbNewLine & ex.StackTrace
            Return CameraError.SoftwareError
        End Try
    End Function

    ''' <summary>
    ''' Only ctDFK does any work here. For ctSensoray2250 an initialized call returns None without
    ''' touching the device.
    ''' </summary>
    Public Function Activate() As CameraError
        Try
            If gbInit = False Then
                Return CameraError.NotInit
            End If
            Select Case gFrameGrabberType
                Case CameraType.ctDFK
                    Dim iError As Integer = DFKCamera.Activate()
                    If iError <> 0 Then
                        Return (CameraError.AcquireFailure)
                    End If
            End Select
            Return CameraError.None
        Catch ex As Exception
            gLastErrorInfo = "Camera Activate Error: " & ex.Message & vbNewLine & ex.StackTrace
            Return CameraError.SoftwareError
        End Try
    End Function

    ''' <summary>
    ''' Mirrors Activate: a nonzero DFK result maps to AcquireFailure, and other types return None.
    ''' </summary>
    Public Function Deactivate() As CameraError
        Try
            If gbInit = False Then
                Return CameraError.NotInit
            End If
            Select Case gFrameGrabberType
                Case CameraType.ctDFK
                    Dim iError As Integer = DFKCamera.Deactivate()
                    If iError <> 0 Then
                        Return (CameraError.AcquireFailure)
                    End If
            End Select
            Return CameraError.None
        Catch ex As Exception
            gLastErrorInfo = "Camera Deactivate Error: " & ex.Message & vbNewLine & ex.StackTrace
            Return CameraError.SoftwareError
        End Try
    End Function

    ''' <summary>
    ''' The handle, device context, brightness, contrast and channel are not read. Once initialized,
    ''' every camera type returns None.
    ''' </summary>
    Public Function DisplayImage(ByVal hPicture As IntPtr, ByVal dcPicture As IntPtr, Optional ByVal iBrightness As Integer = -9999, Optional ByVal dContrast As Double = -1, Optional ByVal iChannel As Integer = -1) As CameraError
        Try
            If gbInit = False Then
                Return CameraError.NotInit
            End If
            Select Case gFrameGrabberType
                Case CameraType.ctSensoray2250
                    Return (CameraError.None)
                Case CameraType.ctDFK
                    Return CameraError.None
            End Select
            Return CameraError.None
        Catch ex As Exception
            gLastErrorInfo = "Camera Display Image Error: " & ex.Message & vbNewLine & ex.StackTrace
            Return CameraError.SoftwareError
        End Try
    End Function

    ''' <summary>
    ''' On success bmpImage is replaced with a new bitmap owned by the caller. CameraStatus receives
    ''' the raw SN_GetFrame result for ctSensoray2250, or 3 when not initialized. iBrightness,
    ''' dContrast, iChannel and sTempFilePathOnly are not read.
    ''' </summary>
    Public Function GetImage(ByVal iBrightness As Short, ByVal dContrast As Double, ByVal iChannel As Short, ByRef bmpImage As Bitmap, ByRef sImage As MemoryStream, ByRef CameraStatus As Integer, Optional ByVal sTempFilePathOnly As String = Nothing) As CameraError
        Dim bmih As New BITMAPINFOHEADER ' Create info header structure
        ' Upper bound 1,105,920, the same value passed as iBytesFilled below, leaving room beyond
        ' the 1,036,800 bytes the 720x480 24bpp bitmap reads.
        Dim buffer As Byte() = New Byte(1105920) {}
        Dim RetError As CameraError
        RetError = CameraError.None

        Try
            If gbInit = False Then
                CameraStatus = 3
                Return CameraError.NotInit
            End If

            ' The flag is checked before it is set, so the NotInit return above never changes it.
            If gbGettingImage = True Then
                Return CameraError.AcquireFailure
            End If
            gbGettingImage = True

            ' The caller's previous bitmap is disposed before acquisition starts. It is gone even
            ' if the capture then fails, so callers must not reuse it.
            If Not bmpImage Is Nothing Then
                bmpImage.Dispose()
            End If

            Select Case gFrameGrabberType
                Case CameraType.ctSensoray2250

                    Dim iError As Integer
                    Dim iBytesFilled As Integer = 1105920

                    ' A failed frame read is retried once. Only a second nonzero result returns
                    ' AcquireFailure, and CameraStatus then holds the second call's code.
                    iError = SN_GetFrame(iBytesFilled, buffer, bmih, LayerCount.MID2250_SEQMODE.MID2250_SEQMODE_DEFAULT, 0)
                    CameraStatus = iError
                    If iError <> 0 Then
                        iError = SN_GetFrame(iBytesFilled, buffer, bmih, LayerCount.MID2250_SEQMODE.MID2250_SEQMODE_DEFAULT, 0)
                        CameraStatus = iError
                        If iError <> 0 Then
                            gbGettingImage = False
                            Return (CameraError.AcquireFailure)
                        End If
                    End If
                    Dim Bitmap As Bitmap
                    Dim newBitmap As Bitmap
                    ' The frame is copied into a Bitmap of its own, as Mono's GDI+ can't read a
                    ' 24bpp Bitmap built over the caller's memory. Stride 2160 is 720 pixels times
                    ' 3 bytes, so the frame uses 720*480*3 = 1,036,800 bytes of the buffer.
                    Bitmap = New Bitmap(720, 480, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Dim bmData As System.Drawing.Imaging.BitmapData = Bitmap.LockBits(New Rectangle(0, 0, 720, 480), System.Drawing.Imaging.ImageLockMode.WriteOnly, Bitmap.PixelFormat)
                    ' Copies 2160*480 = 1,036,800 bytes, the first rows of the buffer from index
                    ' 0. The remaining 69,121 bytes of the 1,105,921-element array are not read.
                    Marshal.Copy(buffer, 0, bmData.Scan0, 2160 * 480)
                    Bitmap.UnlockBits(bmData)
                    ' The DIB's rows run bottom-up. Flipped before scaling, as Mono's GDI+ doesn't
                    ' flip a bitmap that has been drawn on.
                    Bitmap.RotateFlip(RotateFlipType.RotateNoneFlipY)
                    ' Scales 720x480 down to 640x480 and copies the pixels.
                    newBitmap = New Bitmap(Bitmap, 640, 480)
                    Dim cropArea As New Rectangle(0, 0, 640, 480)
                    ' Clone over the full 640x480 rectangle gives bmpImage a bitmap of its own.
                    ' Disposing the two intermediates on the next lines therefore leaves it valid.
                    bmpImage = newBitmap.Clone(cropArea, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    newBitmap.Dispose()
                    Bitmap.Dispose()

                Case CameraType.ctDFK
                    ' Waits 100 ms before each DFK read.
                    Threading.Thread.Sleep(100)
                    ' Either a False return or a Nothing bitmap yields AcquireFailure. Both checks
                    ' set RetError, so the flag below is still reset and the method still returns
                    ' normally.
                    If DFKCamera.GetImage(giCameraNumber, bmpImage) = False Then
                        RetError = CameraError.AcquireFailure
                    End If
                    If bmpImage Is Nothing Then
                        RetError = CameraError.AcquireFailure
                    End If
            End Select

            gbGettingImage = False

            Return RetError
        Catch ex As Exception
            gbGettingImage = False
            gLastErrorInfo = "Camera Get Image Error: " & ex.Message & vbNewLine & ex.StackTrace
            Return CameraError.SoftwareError
        End Try
    End Function

    ''' <summary>
    ''' hPicture and dcPicture are not read. For ctDFK both branches do nothing and return None.
    ''' </summary>
    Public Function LiveImage(ByVal hPicture As IntPtr, ByVal dcPicture As IntPtr, ByVal bLive As Boolean) As CameraError
        Try
            If gbInit = False Then
                Return CameraError.NotInit
            End If
            ' In both branches the Sensoray stream is restarted with MPEG-4 at giBitRate, with video
            ' rendering on only when live. Only the live branch closes and reopens the device first.
            If bLive = True Then
                'need to enable overlay for live image
                Select Case gFrameGrabberType
                    Case CameraType.ctSensoray2250
                        ' The live branch stops the stream and closes the device before reopening
                        ' it. An early InitFailure return from any later step leaves the stream
                        ' stopped, and gbInit is not changed.
                        SN_StopStream(0)
                        SN_Close()
                        If SN_Open() <> 0 Then
                            Return (CameraError.InitFailure)
                        End If
                        If SN_SetOpMode(MID2250_OPMODE.MID2250_OPMODE_NORMAL, 0) <> 0 Then
                            Return (CameraError.InitFailure)
                        End If
                        If SN_SetEncodeType(MID2250_ENCODING.MID2250_ENCODE_MPEG4, 0) <> 0 Then
                            Return (CameraError.InitFailure)
                        End If
                        If SN_SetBitrate(giBitRate, 0) <> 0 Then
                            Return (CameraError.InitFailure)
                        End If
                        If SN_SetRenderVideo(True, 0) <> 0 Then
                            Return (CameraError.InitFailure)
                        End If
                        If SN_StartStream(0) <> 0 Then
                            Return (CameraError.InitFailure)
                        End If
                End Select
            Else
                'need to disable overlay for live image
                Select Case gFrameGrabberType
                    Case CameraType.ctSensoray2250
                        ' The non-live branch keeps the device open and restarts the stream with
                        ' rendering off.
                        SN_StopStream(0)
                        If SN_SetOpMode(MID2250_OPMODE.MID2250_OPMODE_NORMAL, 0) <> 0 Then
                            Return (CameraError.InitFailure)
                        End If
                        If SN_SetEncodeType(MID2250_ENCODING.MID2250_ENCODE_MPEG4, 0) <> 0 Then
                            Return (CameraError.InitFailure)
                        End If
                        If SN_SetBitrate(giBitRate, 0) <> 0 Then
                            Return (CameraError.InitFailure)
                        End If
                        If SN_SetRenderVideo(False, 0) <> 0 Then
                            Return (CameraError.InitFailure)
                        End If
                        If SN_StartStream(0) <> 0 Then
                            Return (CameraError.InitFailure)
                        End If
                End Select
            End If
            Return CameraError.None
        Catch ex As Exception
            gLastErrorInfo = "Camera Live Iamge Error: " & ex.Message & vbNewLine & ex.StackTrace
            Return CameraError.SoftwareError
        End Try
    End Function

    ''' <summary>
    ''' Returns NotInit before the first Try, so the NI viewers are disposed only when a camera was
    ''' initialized.
    ''' </summary>
    Public Function Close() As CameraError
        If gbInit = False Then
            Return (CameraError.NotInit)
        End If
        Dim ceError As CameraError = CameraError.None
        Try
            Select Case gFrameGrabberType
                Case CameraType.ctSensoray2250
                    SN_StopStream(0)
                    SN_Close()
                Case CameraType.ctDFK
                    Dim iError As Integer = DFKCamera.Close(giCameraNumber)
                    If iError <> 0 Then
                        ceError = CameraError.Close
                    End If
            End Select
            ' Dropping both camera objects means this instance no longer holds its camera objects
            ' after Close.
            If Not SensorayFrameGrabber Is Nothing Then
                SensorayFrameGrabber = Nothing
            End If
            If Not DFKCamera Is Nothing Then
                DFKCamera = Nothing
            End If
            gbInit = False
        Catch ex As Exception
            gLastErrorInfo = "Camera Close Error: " & ex.Message & vbNewLine & ex.StackTrace
            ceError = CameraError.SoftwareError
        End Try
        ' Viewer disposal has its own Try, so it still runs after a hardware close failure. A
        ' failure here overrides any earlier code with VisionException.
        Try
            If Not NIVision Is Nothing Then
                NIVision.Dispose()
            End If
            If Not NIVision2 Is Nothing Then
                NIVision2.Dispose()
            End If
        Catch ex As Exception
            gLastErrorInfo = "Camera Close Error: " & ex.Message & vbNewLine & ex.StackTrace
            ceError = CameraError.VisionException
        End Try
        ' gbInit is cleared even when the first Try caught an exception before reaching its own
        ' reset.
        gbInit = False
        Return ceError
    End Function

    ''' <summary>
    ''' Only the upper bound of 1400 is applied here. For example, SetFocus(1500) stores 1400 and
    ''' SetFocus(200) stores 200. The value is only stored, with no device call for either type.
    ''' </summary>
    Public Function SetFocus(ByVal iValue As Integer) As CameraError
        If gbInit = False Then
            Return CameraError.NotInit
        End If
        giFocus = iValue
        If giFocus > 1400 Then
            giFocus = 1400
        End If
        Try
            Select Case gFrameGrabberType
                Case CameraType.ctSensoray2250
                Case CameraType.ctDFK
            End Select
            Return CameraError.None
        Catch ex As Exception
            gLastErrorInfo = "Camera Set Focus Error: " & ex.Message & vbNewLine & ex.StackTrace
            Return CameraError.SoftwareError
        End Try
    End Function

    Public Function IncrementFocus(ByVal iIncrement As Integer) As CameraError
        If gbInit = False Then
            Return CameraError.NotInit
        End If
        ' The upper clamp is applied after adding. For example, 1300 + 150 = 1450, which becomes
        ' 1400. A negative increment can take the value below 400.
        giFocus = giFocus + iIncrement
        If giFocus > 1400 Then
            giFocus = 1400
        End If
        Try
            Select Case gFrameGrabberType
                Case CameraType.ctSensoray2250
                Case CameraType.ctDFK

            End Select
            Return CameraError.None
        Catch ex As Exception
            gLastErrorInfo = "Camera Increment Focus Error: " & ex.Message & vbNewLine & ex.StackTrace
            Return CameraError.SoftwareError
        End Try
    End Function

    Public Function DecrementFocus(ByVal iDecrement As Integer) As CameraError
        If gbInit = False Then
            Return CameraError.NotInit
        End If
        ' The lower clamp is applied after subtracting. For example, 500 - 200 = 300, which
        ' becomes 400.
        giFocus = giFocus - iDecrement
        If giFocus < 400 Then
            giFocus = 400
        End If
        Try
            Select Case gFrameGrabberType
                Case CameraType.ctSensoray2250

                Case CameraType.ctDFK
            End Select
            Return CameraError.None
        Catch ex As Exception
            gLastErrorInfo = "Camera Decrement Focus Error: " & ex.Message & vbNewLine & ex.StackTrace
            Return CameraError.SoftwareError
        End Try
    End Function

    ''' <summary>
    ''' Does not require Init. Both images are read from files into the viewers as Rgb32, the
    ''' template is learned, and the source is searched within NIVision.Roi for at most one match.
    ''' XPos, YPos and dReturnScore are written only when a match is found, so otherwise callers see
    ''' their previous values.
    ''' </summary>
    Public Function ColorPatternMatch(ByVal TemplatePath As String, ByVal SourcePath As String, ByRef NumberOfMatches As Integer, _
        ByRef XPos As Double, ByRef YPos As Double, Optional ByVal iMinContrast As Integer = 0, _
        Optional ByVal iScore As Integer = 800, Optional ByVal bSubPixel As Boolean = False, Optional ByRef dReturnScore As Double = 0) As CameraError
        'Version 3.1.0.0 and higher
        Try
            If NIVision Is Nothing Then
                Return (CameraError.VisionNothing)
            End If
            If NIVision2 Is Nothing Then
                Return (CameraError.VisionNothing)
            End If
            Try
                NIVision.Image.Type = ImageType.Rgb32
                NIVision.Image.ReadFile(SourcePath)
                NIVision2.Image.Type = ImageType.Rgb32
                NIVision2.Image.ReadFile(TemplatePath)

                Dim learnOptions As New LearnColorPatternOptions(LearnMode.All, ImageFeatureMode.ColorAndShape)
                ' The template is learned with both color and shape features, while the match
                ' options below search by shape features only, with ColorWeight 200 and low color
                ' sensitivity.
                Analysis.Algorithms.LearnColorPattern(NIVision2.Image, learnOptions)
                Dim pmResultsArray As Collections.ObjectModel.Collection(Of PatternMatch)
                Dim matchOptions As New MatchColorPatternOptions
                matchOptions.MatchMode = MatchMode.ShiftInvariant
                ' iScore is the minimum match score, 800 by default. A weaker match gives
                ' NumberOfMatches = 0 with a return of None, not an error.
                matchOptions.MinimumMatchScore = iScore
                matchOptions.NumberOfMatchesRequested = 1
                matchOptions.MinimumContrast = iMinContrast
                matchOptions.ColorWeight = 200
                matchOptions.FeatureMode = ImageFeatureMode.Shape
                matchOptions.ColorSensitivity = ColorSensitivity.Low
                matchOptions.SearchStrategy = SearchStrategy.Conservative
                matchOptions.SubpixelAccuracy = bSubPixel
                pmResultsArray = Analysis.Algorithms.MatchColorPattern(NIVision.Image, NIVision2.Image, matchOptions, NIVision.Roi)
                NumberOfMatches = pmResultsArray.Count
                If NumberOfMatches > 0 Then
                    XPos = pmResultsArray(0).Position.X
                    YPos = pmResultsArray(0).Position.Y
                    dReturnScore = pmResultsArray(0).Score
                End If
                pmResultsArray.Clear()
                learnOptions = Nothing
                matchOptions = Nothing
            Catch ex As Exception
                ' Errors inside the NI calls, such as an unreadable file path, return
                ' VisionException. Errors outside them return SoftwareError.
                gLastErrorInfo = "Color Pattern Match NI Error: " & ex.Message & vbNewLine & ex.StackTrace
                Return (CameraError.VisionException)
            End Try
            Return (CameraError.None)
        Catch ex As Exception
            gLastErrorInfo = "Color Pattern Match Error: " & ex.Message & vbNewLine & ex.StackTrace
            Return (CameraError.SoftwareError)
        End Try

    End Function

    ''' <summary>
    ''' Only ctDFK queries the device. For ctSensoray2250 sSerialNumber is left unchanged and None
    ''' is returned.
    ''' </summary>
    Public Function GetSerialNumber(ByRef sSerialNumber As String) As CameraError
        If gbInit = False Then
            Return CameraError.NotInit
        End If

        Try
            Select Case gFrameGrabberType
                Case CameraType.ctDFK
                    Dim iError As Integer
                    iError = DFKCamera.GetSerialNumber(giCameraNumber, sSerialNumber)
                    If iError <> 0 Then
                        Return CameraError.AcquireFailure
                    End If
            End Select
            Return CameraError.None
        Catch ex As Exception
            gLastErrorInfo = "Get Serial Number Error: " & ex.Message & vbNewLine & ex.StackTrace
            Return CameraError.SoftwareError
        End Try
    End Function

    ''' <summary>
    ''' Camera numbers are shown 1-based: with giCameraNumber = 0 every message begins "Camera 1".
    ''' Codes without a Case, including any value outside the enum, give "Undefined Error".
    ''' </summary>
    Public Function ErrorMessage(ByVal ceError As CameraError) As String
        Try
            Dim sMess As String
            Select Case ceError
                Case CameraError.None
                    sMess = "No Error"
                Case CameraError.NotInit
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " Not Initialized"
                Case CameraError.AcquireFailure
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " Acquire Image Failure"
                Case CameraError.AlreadyInit
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " Already Initialized"
                Case CameraError.Close
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " Close Failure"
                Case CameraError.DisplayFailure
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " Display Image Failure"
                Case CameraError.InitFailure
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " Initialize Failure"
                Case CameraError.VisionFailure
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " Vision Failure. Install and Activate NI Vision Run-Time 8.2 or later"
                Case CameraError.PatternFailure
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " Pattern Match Failure. Activate NI Vision Run-Time 8.2 or later"
                Case CameraError.CountFailure
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " Incorrect Number of Cameras Connected"
                Case CameraError.SoftwareError
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " Internal software error has occured" & vbNewLine & gLastErrorInfo
                Case CameraError.VisionNothing
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " NI Vision is nothing"
                Case CameraError.VisionProduct
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " NI Vision Product Error"
                Case CameraError.NotSupported
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " The selected Frame Grabber is no longer supported" & vbNewLine & gLastErrorInfo
                Case CameraError.VisionException
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " NI Vision Exception Error" & vbNewLine & gLastErrorInfo
                Case Else
                    sMess = "Camera " & (giCameraNumber + 1).ToString & " Undefined Error"
            End Select
            Return sMess
        Catch ex As Exception
            Return ("Camera internal software error message has occured")
        End Try
    End Function

    'version 2.0.0.2 and hiegher
    Public Function GetFocus() As Integer
        Return giFocus
    End Function

    Public Function GetCameraType() As CameraType
        Return gFrameGrabberType
    End Function

    ''' <summary>
    ''' True only between a successful Init and Close.
    ''' </summary>
    Public Function GetInit() As Boolean
        Return gbInit
    End Function

    ''' <summary>
    ''' The sizes are fixed per type, not read from the device. For ctSensoray2250, 640x480 matches
    ''' the bitmap GetImage produces after scaling from 720x480. Before Init both outputs are set to
    ''' 0.
    ''' </summary>
    Public Function GetImageSize(ByRef iX As Integer, ByRef iY As Integer) As CameraError
        'Version 3.0.1.1 and higher
        Try
            If gbInit = False Then
                iX = 0
                iY = 0
                Return (CameraError.NotInit)
            End If
            Select Case gFrameGrabberType
                Case CameraType.ctSensoray2250
                    iX = 640 : iY = 480
                Case CameraType.ctDFK
                    iX = 1024 : iY = 768
                Case Else
                    iX = 640 : iY = 480
            End Select
        Catch ex As Exception
            gLastErrorInfo = "Get Image Size Error: " & ex.Message & vbNewLine & ex.StackTrace
            Return (CameraError.SoftwareError)
        End Try
        Return (CameraError.None)
    End Function

    ''' <summary>
    ''' Does not check gbInit. Exceptions are recorded in gLastErrorInfo only, and the caller gets
    ''' no result.
    ''' </summary>
    Public Sub ShowSettingsDialog()
        'Version 3.0.7.0 and higher
        '13.6.5190.12111 and higher
        Try
            Select Case gFrameGrabberType
                Case CameraType.ctDFK
                    DFKCamera.ShowSettingsDialog()
            End Select
        Catch ex As Exception
            gLastErrorInfo = "Show Settings Dialog Error: " & ex.Message & vbNewLine & ex.StackTrace
        End Try
    End Sub

    ''' <summary>
    ''' Like ShowSettingsDialog, this only acts for ctDFK, and failures are visible only through
    ''' gLastErrorInfo.
    ''' </summary>
    Public Sub ShowPropertiesDialog()
        ' 4.0.5695.21239
        Try
            Select Case gFrameGrabberType
                Case CameraType.ctDFK
                    DFKCamera.ShowPropertyDialog()
            End Select
        Catch ex As Exception
            gLastErrorInfo = "Show Properties Dialog Error: " & ex.Message & vbNewLine & ex.StackTrace
        End Try
    End Sub

End Class
