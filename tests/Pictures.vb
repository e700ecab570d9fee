''' <summary>
''' Draws the pictures the tests give the stand-ins, in a folder of their own.
''' </summary>
Module Pictures

    Function NewFolder() As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "zenlevio-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Saves a picture of the given size, the top half in one colour and the bottom half in another,
    ''' with a green square at (x, y) when size is above 0.
    ''' </summary>
    Function SavePicture(ByVal path As String, ByVal width As Integer, ByVal height As Integer, ByVal top As Color, ByVal bottom As Color,
                         Optional ByVal x As Integer = 0, Optional ByVal y As Integer = 0, Optional ByVal size As Integer = 0) As String
        Using picture As New Bitmap(width, height, Imaging.PixelFormat.Format24bppRgb), g As Graphics = Graphics.FromImage(picture)
            g.FillRectangle(New SolidBrush(top), 0, 0, width, height \ 2)
            g.FillRectangle(New SolidBrush(bottom), 0, height \ 2, width, height - height \ 2)
            g.FillRectangle(Brushes.Lime, x, y, size, size)
            picture.Save(path, If(path.EndsWith(".bmp"), Imaging.ImageFormat.Bmp, Imaging.ImageFormat.Png))
        End Using
        Return path
    End Function

    ''' <summary>
    ''' Points DFK_CAMERAS at a new folder with one camera, serial 41210007, that sees red over blue
    ''' with a green square; returns the path of that picture.
    ''' </summary>
    Function ConnectDfkCamera() As String
        Dim folder As String = NewFolder()
        Environment.SetEnvironmentVariable("DFK_CAMERAS", folder)
        Return SavePicture(IO.Path.Combine(folder, "41210007.png"), 320, 240, Color.Red, Color.Blue, 40, 30, 20)
    End Function

End Module
