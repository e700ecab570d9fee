''' <summary>
''' A caller's use of ZenleVio: ZenleVioExample sensoray|dfk IMAGE [TEMPLATE SOURCE]
''' </summary>
Module Program

    Function Main(ByVal args As String()) As Integer
        ' Two arguments only capture an image; four also search SOURCE for TEMPLATE; any other
        ' count prints the usage and exits with 2.
        If args.Length <> 2 AndAlso args.Length <> 4 Then
            Console.WriteLine("usage: ZenleVioExample sensoray|dfk IMAGE [TEMPLATE SOURCE]")
            Return 2
        End If
        Dim camera As New ZenleVio.ZenleVio()
        ' Only the exact, case-sensitive "dfk" picks the DFK camera; any other first argument
        ' picks the Sensoray 2250.
        Dim ctCamera As ZenleVio.ZenleVio.CameraType = If(args(0) = "dfk", ZenleVio.ZenleVio.CameraType.ctDFK, ZenleVio.ZenleVio.CameraType.ctSensoray2250)
        ' The results of Init and Activate are printed and not checked, so the run goes on to
        ' GetImage, whose result alone decides whether IMAGE is written.
        Console.WriteLine("Init: " & camera.ErrorMessage(camera.Init(ctCamera)))
        Console.WriteLine("Activate: " & camera.ErrorMessage(camera.Activate()))
        Dim bmpImage As System.Drawing.Bitmap = Nothing, sImage As IO.MemoryStream = Nothing, iStatus As Integer
        Dim ceError As ZenleVio.ZenleVio.CameraError = camera.GetImage(0, 0, 0, bmpImage, sImage, iStatus)
        Console.WriteLine("GetImage: " & camera.ErrorMessage(ceError))
        If ceError = ZenleVio.ZenleVio.CameraError.None Then
            bmpImage.Save(args(1))
        End If
        If args.Length = 4 Then
            Dim iMatches As Integer, dX As Double, dY As Double, dScore As Double
            ' The template path goes before the source path.
            ceError = camera.ColorPatternMatch(args(2), args(3), iMatches, dX, dY, dReturnScore:=dScore)
            Console.WriteLine("ColorPatternMatch: " & camera.ErrorMessage(ceError))
            Console.WriteLine("matches " & iMatches & ", X " & dX & ", Y " & dY & ", score " & dScore)
        End If
        Console.WriteLine("Close: " & camera.ErrorMessage(camera.Close()))
        Return 0
    End Function

End Module
