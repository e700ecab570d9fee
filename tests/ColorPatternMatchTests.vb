''' <summary>
''' Checks ColorPatternMatch end to end: an exact cut from a drawn picture is found at its centre, a
''' colour absent from the picture gives no match, and missing files or a ZenleVio made with False
''' give their own error codes.
''' </summary>
Public Class ColorPatternMatchTests

    <Fact>
    Public Sub FindsATemplateCutFromThePictureAtItsCentre()
        Dim folder As String = NewFolder()
        Dim sSource As String = SavePicture(IO.Path.Combine(folder, "source.png"), 160, 120, Color.Red, Color.Blue, 50, 40, 20)
        Dim sTemplate As String = IO.Path.Combine(folder, "template.png")
        ' The 30 by 30 cut at (45, 35) spans red above row 60 and blue below, with the green
        ' square at (50, 40) inside it, so its centre is 45 + 15 = 60 by 35 + 15 = 50.
        Using source As New Bitmap(sSource), template As Bitmap = source.Clone(New Rectangle(45, 35, 30, 30), source.PixelFormat)
            template.Save(sTemplate)
        End Using
        Dim camera As New ZenleVio()
        Dim iMatches As Integer, dX As Double, dY As Double, dScore As Double
        Assert.Equal(CameraError.None, camera.ColorPatternMatch(sTemplate, sSource, iMatches, dX, dY, dReturnScore:=dScore))
        Assert.Equal(1, iMatches)
        Assert.Equal(60.0, dX)
        Assert.Equal(50.0, dY)
        Assert.True(dScore > 990, dScore.ToString())

        ' A magenta template is in no place of the picture; the last position is kept.
        Dim sMissing As String = SavePicture(IO.Path.Combine(folder, "magenta.png"), 30, 30, Color.Magenta, Color.Magenta)
        ' Magenta differs from red or from blue by 255 out of 765 on every pixel, so no place
        ' scores above about 667, and no match is reported.
        Assert.Equal(CameraError.None, camera.ColorPatternMatch(sMissing, sSource, iMatches, dX, dY))
        Assert.Equal(0, iMatches)
        Assert.Equal(60.0, dX)
    End Sub

    <Fact>
    Public Sub AMissingFileIsAVisionExceptionAndNoViewerIsVisionNothing()
        Dim camera As New ZenleVio()
        Dim iMatches As Integer, dX As Double, dY As Double
        Dim ceError As CameraError = camera.ColorPatternMatch("/nonexistent/template.png", "/nonexistent/source.png", iMatches, dX, dY)
        Assert.Equal(CameraError.VisionException, ceError)
        Assert.Contains("Color Pattern Match NI Error", camera.ErrorMessage(ceError))
        ' a.png and b.png need not exist, yet the answer is VisionNothing rather than
        ' VisionException, so that check comes before any file is read.
        Assert.Equal(CameraError.VisionNothing, New ZenleVio(False).ColorPatternMatch("a.png", "b.png", iMatches, dX, dY))
    End Sub

End Class
