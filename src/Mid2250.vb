Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

' In a namespace of its own, so that ZenleVio's calls reach the board-number declarations of
' ModSensoray.
Namespace LayerCount
''' <summary>
''' Declarations of the mid2250 entry points that take a layer count or board number. The enum
''' values and the structure layout must match the native library exactly.
''' </summary>
Module Mid2250
	'MID2250_SOURCE defines the input sources.
	Enum MID2250_SOURCE
		''' <summary>
		''' Members take the implicit values 0, 1 and 2 and reach the library as plain integers, so
		''' inserting or reordering members changes what the board receives. MID2250_SOURCE_NUM is
		''' the count of inputs, not a selectable input.
		''' </summary>
		MID2250_SOURCE_COMPOSITE_0
		MID2250_SOURCE_SVIDEO_0
		MID2250_SOURCE_NUM
	End Enum
	''' <summary>
	''' IFRAMESONLY is 0 and DEFAULT is 1. SN_GetFrame rejects a frame type outside this range with
	''' 0x100A.
	''' </summary>
	Enum MID2250_SEQMODE
		MID2250_SEQMODE_IFRAMESONLY
		MID2250_SEQMODE_DEFAULT
	End Enum
	''' <summary>
	''' SN_GetStatus fills this through a ByRef pointer, so field order and sizes define the native
	''' layout. Each path is an inline fixed buffer of 260 characters, so a longer path cannot be
	''' held in full.
	''' </summary>
	Structure MIDSRAYSTATUS
        Public iFileSize As UInt32
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> _
        Public szFilePath As String
        ''' <summary>
        ''' This is a 4-byte Integer rather than a Boolean so it keeps the native BOOL size. Treat
        ''' any nonzero value as true instead of comparing to 1.
        ''' </summary>
        Public bIsRecording As Integer
        Public bIsPlaying As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> _
        Public szClipPath As String
    End Structure 'MX_RECORDSTATUS

    ' SN_StartStream starts an audio/video stream that can be viewed
    ' if SN_SetBoardWindow has been called or an encoded stream can be obtained.
    ' aLayerCount		1=video/audio stream.
    ' aLayerCount		2=low resolution video stream and an audio stream.
    '						Note: The low resolution stream can be recorded but not rendered
    '								locally and cannot be recorded at the same time as the video
    '								and audio stream.
    ' Return == 0 indicates success.
    ' Returns MID2250_ERROR_DRIVERNOTOPEN 		(0x1002) if SN_Open not been called yet.
    ' Returns MID2250_ERROR_STREAMRUNNING 		(0x1006) if stream is already started.
    ' Returns MID2250_ERROR_RECORDRUNNING 		(0x1007) if stream is already being recorded, use SN_StopRecord first.
    ' Returns MID2250_ERROR_LAYERCOUNT 			(0x100E) if invalid input
    ' Returns MID2250_ERROR_NOASIGPRESENT		(0x100F)
    ' Returns MID2250_ERROR_INVALIDBOARDNUM     (0x1017)
    ' Returns GENERIC_ERROR_HWERROR				(0xE000) if low level hardware error occurs.
    Public Declare Function SN_StartStream Lib "mid2250" (ByVal aLayerCount As Integer) As Integer


    ' SN_StopStream stops a stream started with SN_StartStream.
    ' Return == 0 indicates success.
    ' Returns MID2250_ERROR_RECORDRUNNING 		(0x1007) if stream is being recorded, use SN_StopRecord first.
    ' Returns MID2250_ERROR_LAYERCOUNT 			(0x100E)
    ' Returns MID2250_ERROR_INVALIDBOARDNUM     (0x1017)
    ' Returns GENERIC_ERROR_HWERROR				(0xE000) if low level hardware error occurs.
    Public Declare Function SN_StopStream Lib "mid2250" (ByVal aLayerCount As Integer) As Integer


    ' SN_SetBoardWindow is used to specify the Window that will be used
    ' for local rendering of a stream.  The stream can also be rendered
    ' off screen and obtained via SN_GetFrame.
    ' hWnd 			    Handle to a Window.
    ' bResize			Indicate if 2250 rendering be resized to fit.
    ' Return == 0 indicates success.
    ' Returns MID2250_ERROR_INVALIDBOARDNUM     (0x1017) if board number is out of bounds
    ' Returns GENERIC_ERROR_HWERROR				(0xE000) if low level hardware error occurs.
    Public Declare Function SN_SetBoardWindow Lib "mid2250" (ByVal hwnd As IntPtr, ByVal bresize As Integer, ByVal boardnum As Integer) As Integer


    ' SN_GetStatus checks the audio/video stream status.
    ' Return == 0 indicates success.
    ' Returns MID2250_ERROR_INVALIDBOARDNUM (0x1017)
    Public Declare Function SN_GetStatus Lib "mid2250" (ByRef status As MIDSRAYSTATUS, ByVal boardnum As Integer) As Integer


    ' SN_StartRecord records incoming audio and video that has been encoded .
    ' to a file on the hard disk. One invocation for each output (stream 0 or stream 1).
    ' dwOutput			Index of maximum number of available outputs. (0 or 1)
    ' szFile			Name of file to be recorded.
    ' nSize				Maximum size that the file can grow to.
    ' nBreakRec			0=no break, 1 thru 60000 = specify break time
    ' Return == 0 indicates success.
    ' Returns MID2250_ERROR_RECORDRUNNING 		(0x1007) if record already started.
    ' Returns MID2250_ERROR_INVALIDBOARDNUM (0x1017)
    ' Returns GENERIC_ERROR_HWERROR				(0xE000) if low level hardware error occurs.
    ' Stopped by User or SN_StopRecord
    Public Declare Function SN_StartRecord Lib "mid2250" (ByVal filename As String, ByVal size As Integer, ByVal breakrec As Integer, ByVal boardnum As Integer) As Integer


    ' SN_StopRecord stop recording.
    ' One invocation for each output video source (0 or 1).
    ' <- 0 returned if successful.
    ' <- -1 returned if failed.
    Public Declare Function SN_StopRecord Lib "mid2250" (ByVal boardnum As Integer) As Integer
End Module
End Namespace
