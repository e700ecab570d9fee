Option Strict Off
Option Explicit On

Imports dorrovelSensorayDLL

''' <summary>
''' Per-board entry points of mid2250. SN_Open must succeed before a stream is started, or
''' SN_StartStream returns 0x1002. Starting a stream that is already being recorded returns 0x1007
''' until SN_StopRecord is called.
''' </summary>
Module ModSensoray

    ' SN_Open opens the driver.
    ' Return == 0 indicates success.
    Public Declare Function SN_Open Lib "mid2250" () As Integer


    ' SN_Close closes the driver.
    ' Return == 0 indicates success.
    Public Declare Function SN_Close Lib "mid2250" () As Integer


    ' Definitions of number of layers and source which can be active (running) 
    'on a 2250 board simultaneously with a particular setting.
    ' <p/><b>NOTE:</b>Due to implementation details, the boardnum parameter
    ' of the SN_SetOpMode is not checked for validity.
    '     * Where this could become a problem is manifested as a MID2250_ERROR_SESSIONCOUNT
    '     * or MID2250_ERROR_SOURCEINUSE error when other API functions are called. 
    '@param mode			The operating mode value. 
    '@param boardnum	Board device number (0 - N (number per system)
    '@return				0 indicates success or an error code non-zero code.
    '    * Possible error codes: 
    '    *  MID2250_ERROR_SESSIONCOUNT				(0x100B) if too many channels are trying to access.
    '    *	MID2250_ERROR_SOURCEINUSE				(0x1012) if source is already being used by other channel.
    '    *	MID2250_ERROR_INVALIDOPMODE				(0x1018) if OPMode is invalid.
    '    *  MID2250_ERROR_INVALIDBOARDNUM			(0x1017) if board number is out of bounds
    '    *	Returns GENERIC_ERROR_HWERROR				(0xE000) if low level hardware error occurs.

    Public Declare Function SN_SetOpMode Lib "mid2250" (ByVal mode As MID2250_OPMODE, ByVal boardnum As Integer) As Integer


    ' SN_SetSource selects a video input source from one of the available
    ' inputs from the MXO board.
    ' nSource				Enumerated video source type to make active
    ' Return == 0 indicates success.
    ' Returns MID2250_ERROR_SOURCEINUSE				(0x1012) if source is already being used by other channel.
    ' Returns MID2250_ERROR_INVALIDBOARDNUM     (0x1017) if board number is out of bounds
    ' Returns GENERIC_ERROR_HWERROR				(0xE000) if low level hardware error occurs.
    Public Declare Function SN_SetSource Lib "mid2250" (ByVal input As MID2250_SOURCE, ByVal boardnum As Integer) As Integer

    ' SN_SetVidSys sets the video system PAL or NTSC
    ' nVidSys				Enumerated video system to use
    ' Return == 0 indicates success or an error code non-zero code.
    '    *  Returns MID2250_ERROR_VIDEOTYPE			(0x1013) if an invalid input is given.
    '    *  Returns MID2250_ERROR_INVALIDBOARDNUM	(0x1017) if board number is out of bounds
    '    *	Returns GENERIC_ERROR_HWERROR			(0xE000) if low level hardware error occurs.
    Public Declare Function SN_SetVidSys Lib "mid2250" (ByVal vidsys As MID2250_VIDSYS, ByVal boardnum As Integer) As Integer


    ' SN_SetEncodeType sets the video encoding algorithm.
    ' MPEG-1 or MPEG-2 integer
    ' <- 0 returned if successful.
    ' <- -1 returned if failed.
    Public Declare Function SN_SetEncodeType Lib "mid2250" (ByVal encodeType As MID2250_ENCODING, ByVal boardnum As Integer) As Integer


    ' SN_SetBitrate sets the Bit Rate for an encode type.
    ' integer
    ' <- 0 returned if successful.
    ' <- -1 returned if failed.
    Public Declare Function SN_SetBitrate Lib "mid2250" (ByVal bitrate As Integer, ByVal boardnum As Integer) As Integer


    ' SN_StartStream starts an audio/video stream that can be viewed
    ' if SN_SetBoardWindow has been called or an encoded stream can be obtained.
    ' Return == 0 indicates success.
    ' Returns MID2250_ERROR_DRIVERNOTOPEN			(0x1002) if SN_Open not been called yet.
    ' Returns MID2250_ERROR_STREAMRUNNING			(0x1006) if stream is already started.
    ' Returns MID2250_ERROR_RECORDRUNNING			(0x1007) if stream is already being recorded, use SN_StopRecord first.
    ' Returns MID2250_ERROR_INVALIDBOARDNUM     (0x1017) if board number is out of bounds
    ' Returns GENERIC_ERROR_HWERROR						(0xE000) if low level hardware error occurs.
    Public Declare Function SN_StartStream Lib "mid2250" (ByVal boardnum As Integer) As Integer


    ' SN_StopStream stops a stream started with SN_StartStream.
    ' Return == 0 indicates success.
    ' Returns MID2250_ERROR_INVALIDBOARDNUM (0x1017) if board number is out of bounds
    ' Returns GENERIC_ERROR_HWERROR					(0xE000) if low level hardware error occurs.
    Public Declare Function SN_StopStream Lib "mid2250" (ByVal boardnum As Integer) As Integer
    '  Note: The audio loopback from line input to the speaker is enabled when the stream
    '    is started and disabled when the stream is stopped.

    ' SN_SetBoardWindow is used to specify the Window that will be used
    ' for local rendering of a stream.  The stream can also be rendered
    ' off screen and obtained via SN_GetFrame.
    ' hWnd					Handle to a Window.
    ' bResize				Indicate if 2250 rendering be resized to fit.
    ' Return == 0 indicates success.
    ' Returns MID2250_ERROR_INVALIDBOARDNUM (0x1017) if board number is out of bounds
    ' Returns GENERIC_ERROR_HWERROR					(0xE000) if low level hardware error occurs.
    Public Declare Function SN_SetBoardWindow Lib "mid2250" (ByVal hwnd As IntPtr, ByVal bresize As Integer, ByVal boardnum As Integer) As Integer


    ' SN_SetRenderVideo controls rendering of video to monitor.
    ' Since rendering loops data captured directly to the monitor,
    ' it also allows the monitor to be used to view the default
    ' source (s-video) including DVD and Camcorders while in the
    ' MID2250_OPMODE_MPEGONLY_CAPTURE mode.
    ' bDisplayVideo		TRUE - display video, FALSE - Do not display video
    ' <- 0 returned if successful.
    ' <- -1 returned if failed.
    Public Declare Function SN_SetRenderVideo Lib "mid2250" (ByVal bDisplayVideo As Boolean, ByVal boardnum As Integer) As Integer

    ' SN_GetFrame renders the most recent video frame into a buffer
    ' passed in via pFrame so long as the frame can be rendered into
    ' the BITMAPINFO provided.  Currently only 24 bit RGB and 32 bit
    ' RGB return ARGB formatted data.  Other types will return data
    ' but not including an Alpha channel.
    'Return == 0 indicates success.
    ' Returns MID2250_ERROR_INPUTSIZE			    (0x1000) if input size is less than the cumulative bitmapinfoheader size.
    ' Returns MID2250_ERROR_STREAMNOTRUNNING		(0x1009) if stream is not running.
    ' Returns MID2250_ERROR_INVALIDFRAMETYPE		(0x100A) nType is less than MID2250_SEQMODE_IFRAMESONLY or greater than MID2250_SEQMODE_DEFAULT.
    ' Returns MID2250_ERROR_BADFRAME			    (0x100C) if unable to read from buffer.
    ' Returns MID2250_ERROR_INVALIDBOARDNUM     (0x1017) if board number is out of bounds'
    ' Returns GENERIC_ERROR_HWERROR					(0xE000) if low level hardware error occurs.
    Public Declare Function SN_GetFrame Lib "mid2250" (ByVal inSize As Integer, ByVal pFrame() As Byte, ByRef pBMI As BITMAPINFOHEADER, ByVal type As Integer, ByVal board As Integer) As Integer

    ' SN_SetFrameFilter to set the "filtering" (anti-aliasing??)in the scope.  Valid values for nFilter are:
    '   0, 1, 2 and 3. Filter = 1 results in no filtering.
    ' <- 0 returned if successful.
    ' <- -1 returned if failed.

    Public Declare Function SN_SetFrameFilter Lib "mid2250" (ByVal filter As Integer, ByVal board As Integer) As Integer


    ''' <summary>
    ''' SN_SetOpMode receives the values 0 to 3 in declaration order. That call does not check
    ''' boardnum, so a wrong board number shows up later as 0x100B or 0x1012 from other calls.
    ''' </summary>
    Public Enum MID2250_OPMODE
        MID2250_OPMODE_NORMAL
        MID2250_OPMODE_MJPEG_CAPTURE
        MID2250_OPMODE_MPEGONLY_CAPTURE
        MID2250_OPMODE_SAMPLEGRAB
    End Enum
    ''' <summary>
    ''' Composite is 0 and S-Video is 1, passed unchanged to SN_SetSource. MID2250_SOURCE_NUM (2) is
    ''' the count of inputs, not an input.
    ''' </summary>
    Public Enum MID2250_SOURCE
        MID2250_SOURCE_COMPOSITE_0
        MID2250_SOURCE_SVIDEO_0
        MID2250_SOURCE_NUM
    End Enum

    ''' <summary>
    ''' PAL is 1 and NTSC is 2. No member has the value 0, so an unassigned MID2250_VIDSYS variable
    ''' holds a value that SN_SetVidSys can reject with 0x1013.
    ''' </summary>
    Public Enum MID2250_VIDSYS
        MID2250_VIDSYS_PAL = 1
        MID2250_VIDSYS_NTSC
    End Enum

    ''' <summary>
    ''' MPEG1 through MOTIONJPEG are 0 to 3, and MPEG4DIVX is explicitly 9, so 4 to 8 have no
    ''' member. The library receives the raw number, so keep the explicit 9 when adding members.
    ''' </summary>
    Public Enum MID2250_ENCODING
        MID2250_ENCODE_MPEG1
        MID2250_ENCODE_MPEG2
        MID2250_ENCODE_MPEG4
        MID2250_ENCODE_MOTIONJPEG
        MID2250_ENCODE_MPEG4DIVX = 9
    End Enum

    ''' <summary>
    ''' Mirrors the Windows GDI BITMAPINFOHEADER. Nine 4-byte fields and two 2-byte fields give 40
    ''' bytes, which is the value biSize is expected to hold. SN_GetFrame takes this ByRef, so
    ''' reordering or resizing fields breaks the layout it reads.
    ''' </summary>
    Public Structure BITMAPINFOHEADER
        Public biSize As Integer
        Public biWidth As Integer
        ''' <summary>
        ''' In GDI a positive height means rows are stored bottom-up, and a negative height means
        ''' top-down.
        ''' </summary>
        Public biHeight As Integer
        ''' <summary>
        ''' GDI requires this to be 1.
        ''' </summary>
        Public biPlanes As Short
        ''' <summary>
        ''' Per SN_GetFrame, only 24 and 32 return ARGB data. Other depths come back without an
        ''' alpha channel.
        ''' </summary>
        Public biBitCount As Short
        ''' <summary>
        ''' 0 is BI_RGB, meaning uncompressed pixels.
        ''' </summary>
        Public biCompression As Integer
        ''' <summary>
        ''' Pixel data follows the GDI row rule: stride = ((biWidth * biBitCount + 31) \ 32) * 4,
        ''' then size = stride * |biHeight|. For example, 640 x 480 at 24 bits gives a stride of
        ''' 1920 and 1920 * 480 = 921,600 bytes.
        ''' </summary>
        Public biSizeImage As Integer
        Public biXPelsPerMeter As Integer
        Public biYPelsPerMeter As Integer
        Public biClrUsed As Integer
        Public biClrImportant As Integer
    End Structure

End Module
