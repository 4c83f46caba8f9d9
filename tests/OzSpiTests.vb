''' <summary>
''' PPM files are written here and OzPB is checked on how it loads them. MakePpm builds a 100 x 100
''' picture, red with a blue 10 x 10 top left corner, and Form1Tests also copies one into its
''' folder. The binary P6 file is expected to load at full size with the corner in place, while the
''' P3 file loads nothing and leaves the size at 0 x 0.
''' </summary>
Public Class OzSpiTests
    ''' <summary>
    ''' A 100 x 100 red PPM with a blue 10 x 10 top left corner; P6 is binary, P3 the text form.
    ''' </summary>
    Friend Function MakePpm(ByVal name As String, ByVal kind As String) As String
        Dim p As String = Path.Combine(Dir, name)
        ' The header holds the kind, then width and height, then the maximum value 255, each ended
        ' by a line feed. Three bytes per pixel (R, G, B) follow, row by row.
        Dim data As New List(Of Byte)(System.Text.Encoding.ASCII.GetBytes(kind & vbLf & "100 100" & vbLf & "255" & vbLf))
        For y As Integer = 0 To 99
            For x As Integer = 0 To 99
                data.AddRange(If(x < 10 AndAlso y < 10, {CByte(0), CByte(0), CByte(255)}, {CByte(255), CByte(0), CByte(0)}))
            Next
        Next
        Directory.CreateDirectory(Dir)
        File.WriteAllBytes(p, data.ToArray)
        Return p
    End Function

    <Fact>
    Public Sub PluginShowsABinaryPpm()
        Dim pb As OzPB = NewPB(100, 100)
        Dim seen As String = Nothing
        AddHandler pb.OzImageFileChanged, Sub(s, e) seen = e.ImageFile
        Dim file As String = MakePpm("plugin.ppm", "P6")
        pb.OzImageFile = file
        Assert.Equal(file, seen)
        Assert.Equal(New Size(100, 100), pb.OzImageSize)
        Using b As Bitmap = Painted(pb)
            Assert.True(Near(b.GetPixel(3, 3), Color.Blue), b.GetPixel(3, 3).ToString)
            Assert.True(Near(b.GetPixel(50, 95), Color.Red), b.GetPixel(50, 95).ToString)
        End Using
        Close(pb)
    End Sub

    <Fact>
    Public Sub FileThePluginRefusesLoadsNothing()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzImageFile = MakePpm("text.ppm", "P3")
        Assert.Equal(New Size(0, 0), pb.OzImageSize)
        Using b As Bitmap = Painted(pb)
            Assert.False(Near(b.GetPixel(50, 50), Color.Red))
        End Using
        Close(pb)
    End Sub
End Class
