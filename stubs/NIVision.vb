' Stand-in for National Instruments' Vision .NET library, which no registry serves here. It holds
' only what ZenleVio calls, and does the work for real: images are read from their files, the
' template is learned from its pixels, and matching is an exhaustive search scored by colour.
Namespace NationalInstruments.Vision

    Public Enum ImageType
        Rgb32
    End Enum

    Public Enum LearnMode
        All
    End Enum

    Public Enum ImageFeatureMode
        ColorAndShape
        Shape
    End Enum

    Public Enum MatchMode
        ShiftInvariant
    End Enum

    Public Enum ColorSensitivity
        Low
    End Enum

    Public Enum SearchStrategy
        Conservative
    End Enum

    ''' <summary>
    ''' An image as 32-bit ARGB pixels, row by row from the top.
    ''' </summary>
    Public Class VisionImage
        Public Property Type As ImageType = ImageType.Rgb32
        Friend Width As Integer
        Friend Height As Integer
        Friend Pixels As Integer()
        ''' <summary>
        ''' The pixels as they were when LearnColorPattern last ran; Nothing until then.
        ''' </summary>
        Friend LearnedPixels As Integer()

        ''' <summary>
        ''' Throws when the file is missing or holds no picture. Reading a new file forgets what was
        ''' learned.
        ''' </summary>
        Public Sub ReadFile(ByVal fileName As String)
            Using bmpFile As New Bitmap(fileName)
                Dim rect As New Rectangle(0, 0, bmpFile.Width, bmpFile.Height)
                Dim data As Imaging.BitmapData = bmpFile.LockBits(rect, Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
                Pixels = New Integer(bmpFile.Width * bmpFile.Height - 1) {}
                For y As Integer = 0 To bmpFile.Height - 1
                    Runtime.InteropServices.Marshal.Copy(data.Scan0 + y * data.Stride, Pixels, y * bmpFile.Width, bmpFile.Width)
                Next
                bmpFile.UnlockBits(data)
                Width = bmpFile.Width
                Height = bmpFile.Height
            End Using
            LearnedPixels = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' A region of interest. Shapes are never added to it here, so it stays empty, and an empty ROI
    ''' searches the whole image.
    ''' </summary>
    Public Class Roi
    End Class

    Public Class LearnColorPatternOptions
        Public Property LearnMode As LearnMode
        Public Property FeatureMode As ImageFeatureMode

        Public Sub New(ByVal mode As LearnMode, ByVal featureMode As ImageFeatureMode)
            Me.LearnMode = mode
            Me.FeatureMode = featureMode
        End Sub
    End Class

    ''' <summary>
    ''' MatchMode, MinimumContrast, ColorWeight, FeatureMode, ColorSensitivity, SearchStrategy and
    ''' SubpixelAccuracy are kept but not acted on.
    ''' </summary>
    Public Class MatchColorPatternOptions
        Public Property MatchMode As MatchMode
        ''' <summary>
        ''' 0 to 1000.
        ''' </summary>
        Public Property MinimumMatchScore As Double = 800
        Public Property NumberOfMatchesRequested As Integer = 1
        Public Property MinimumContrast As Double
        Public Property ColorWeight As Double = 500
        Public Property FeatureMode As ImageFeatureMode
        Public Property ColorSensitivity As ColorSensitivity
        Public Property SearchStrategy As SearchStrategy
        Public Property SubpixelAccuracy As Boolean
    End Class

    Public Class PatternMatch
        ''' <summary>
        ''' The centre of the matched area, in image pixels.
        ''' </summary>
        Public Property Position As PointF
        ''' <summary>
        ''' 0 to 1000; 1000 means the colours are identical.
        ''' </summary>
        Public Property Score As Double
    End Class

End Namespace

Namespace NationalInstruments.Vision.Analysis

    Public Class Algorithms

        Public Shared Sub LearnColorPattern(ByVal image As VisionImage, ByVal options As LearnColorPatternOptions)
            image.LearnedPixels = CType(image.Pixels.Clone(), Integer())
        End Sub

        ''' <summary>
        ''' Scores every place the template fits in the image by the mean difference of the red,
        ''' green and blue values, and returns the best places, not overlapping each other, that
        ''' reach the minimum score, best first.
        ''' </summary>
        Public Shared Function MatchColorPattern(ByVal image As VisionImage, ByVal template As VisionImage, ByVal options As MatchColorPatternOptions, ByVal roi As Roi) As Collections.ObjectModel.Collection(Of PatternMatch)
            If template.LearnedPixels Is Nothing Then
                Throw New InvalidOperationException("The template has not been learned.")
            End If
            Dim tw As Integer = template.Width, th As Integer = template.Height
            Dim candidates As New List(Of PatternMatch)
            ' A place is given up once its differences pass what the minimum score allows.
            Dim maxDifference As Long = CLng(Math.Floor((1000 - options.MinimumMatchScore) / 1000 * 765 * tw * th))
            For y As Integer = 0 To image.Height - th
                For x As Integer = 0 To image.Width - tw
                    Dim difference As Long = 0
                    For ty As Integer = 0 To th - 1
                        Dim row As Integer = (y + ty) * image.Width + x
                        For tx As Integer = 0 To tw - 1
                            Dim a As Integer = image.Pixels(row + tx), b As Integer = template.LearnedPixels(ty * tw + tx)
                            difference += Math.Abs((a >> 16 And 255) - (b >> 16 And 255)) + Math.Abs((a >> 8 And 255) - (b >> 8 And 255)) + Math.Abs((a And 255) - (b And 255))
                        Next
                        If difference > maxDifference Then Exit For
                    Next
                    If difference <= maxDifference Then
                        candidates.Add(New PatternMatch With {.Position = New PointF(x + tw / 2.0F, y + th / 2.0F), .Score = 1000 - difference * 1000.0 / (765.0 * tw * th)})
                    End If
                Next
            Next
            Dim matches As New Collections.ObjectModel.Collection(Of PatternMatch)
            For Each candidate As PatternMatch In candidates.OrderByDescending(Function(c) c.Score)
                If matches.Count >= options.NumberOfMatchesRequested Then Exit For
                If Not matches.Any(Function(m) Math.Abs(m.Position.X - candidate.Position.X) < tw AndAlso Math.Abs(m.Position.Y - candidate.Position.Y) < th) Then
                    matches.Add(candidate)
                End If
            Next
            Return matches
        End Function

    End Class

End Namespace

Namespace NationalInstruments.Vision.WindowsForms

    ''' <summary>
    ''' A viewer that holds one image and the region of interest drawn on it.
    ''' </summary>
    Public Class ImageViewer
        Inherits Control

        Public Property Image As New VisionImage
        Public Property Roi As New Roi
    End Class

End Namespace
